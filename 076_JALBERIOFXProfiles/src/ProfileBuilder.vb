Imports System.Xml
Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Types

Namespace JALBERIO.FX.Profiles
    ''' <summary>
    '''     Base class for parsing profiles.
    ''' </summary>
    Public MustInherit Class ProfileBuilder

#Region " Protected variables "

        'TypeBuilder to generate Type from Self Doc String
        Protected moSNVTTypeBuilder As TypeBuilderEx

#End Region

#Region " Constructors "

        Sub New(ByVal typeBuilder As TypeBuilderEx)
            ' Stored as given, with no Nothing check. Derived parsers call it for every type
            ' string they read.
            moSNVTTypeBuilder = typeBuilder
        End Sub

#End Region

#Region " Public methods "

        ''' <summary>
        '''     Overloaded method.
        ''' </summary>
        ''' <param name="profEl"></param>
        Overridable Overloads Function Build(ByVal profEl As XmlElement) As Object
            ' Delegates to InnerBuild unchanged. Derived builders add overloads with typed
            ' results.
            Return InnerBuild(profEl)
        End Function

        ''' <summary>
        '''     Overloaded method.
        ''' </summary>
        ''' <param name="filename"></param>
        Overridable Overloads Function Build(ByVal filename As String) As Object
            ' Always returns Nothing at this level, and no file is read.
            Return Nothing
        End Function

#End Region

#Region " Protected methods "

        ''' <summary>
        '''     Core of the class. Here will be implemented
        '''     the analyze of XML file
        ''' </summary>
        ''' <param name="profEl"></param>
        Protected MustOverride Function InnerBuild(ByVal profEl As XmlElement) As Object

#End Region

    End Class
End Namespace
