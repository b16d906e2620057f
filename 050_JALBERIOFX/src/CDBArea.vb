' Base for one area of a firmware database image, identified by a firmware code and a description.
' It can hold the raw bytes directly, while derived areas fill the protected moTables and rebuild
' the image from them. The CreateCDBTable overloads wrap bytes in the table class that matches the
' requested table type. Two of them first cut a slice from an image, so splitting code in derived
' classes only supplies offsets, lengths and types.
Imports JALBERIO.Common

Namespace JALBERIO.FX
	Public Class CDBArea
        Implements ICDBArea

        Private maArea As Byte()
        Private mshFwCode As Short
        Private msDescription As String
        Private moAreas As New CDBAreas
        '  Fixed table as member
        Protected moTables As CDBTables


        ''' <summary>
        ''' Leaves maArea and moTables as Nothing. Derived classes must create moTables before
        ''' anything reads Tables or adds a table.
        ''' </summary>
        Public Sub New(ByVal fwCode As Short, ByVal description As String)
            mshFwCode = fwCode
            msDescription = description
        End Sub

        Public Sub New(ByVal area As Byte(), ByVal fwCode As Short, ByVal description As String)
            maArea = area
            mshFwCode = fwCode
            msDescription = description
        End Sub

#Region " Properties "
        ReadOnly Property Description() As String Implements ICDBArea.Description
            Get
                Return msDescription
            End Get
        End Property

        Protected Friend Sub setDescription(ByVal descr As String)
            msDescription = descr
        End Sub

        ReadOnly Property FwCode() As Short Implements ICDBArea.FwCode
            Get
                Return mshFwCode
            End Get
        End Property

        Overridable ReadOnly Property Area() As Byte()
            Get
                Return maArea
            End Get
        End Property

        ''' <summary>
        ''' Ignores areaType and returns the same bytes as Area. BACnetArea and EventsArea override
        ''' it with their own selection.
        ''' </summary>
        Overridable ReadOnly Property Area(ByVal areaType As eAreaType) As Byte()
            Get
                Return maArea
            End Get
        End Property

        ReadOnly Property Tables() As CDBTables
            Get
                Return moTables
            End Get
        End Property

        ReadOnly Property CDBAreas() As CDBAreas
            Get
                Return moAreas
            End Get
        End Property
#End Region

#Region " Table Creation "
        ''' <summary>
        ''' Copies length bytes starting at startIndex into a new array, so the table never shares
        ''' storage with the source image, then picks the table class from type. Both header types
        ''' share CDBHeaderTable, and any type without its own case falls back to
        ''' CDBApplicationTable. For example, startIndex 20 with length 14 copies bytes 20 to 33.
        ''' </summary>
        Protected Overridable Function CreateCDBTable(ByVal area As Byte(), ByVal startIndex As Long, _
                                             ByVal length As Integer, ByVal type As eCDBApplicationTable) As CDBTable
            Dim table As CDBApplicationTable
            Dim tableArea As Byte()

            ReDim tableArea(length - 1)
            Array.Copy(area, startIndex, tableArea, 0, length)

            Select Case type
                Case eCDBApplicationTable.StandaloneHeader, _
                     eCDBApplicationTable.DistributedHeader
                    table = New CDBHeaderTable(tableArea, FwCode, Description, type)
                Case eCDBApplicationTable.ExtendedHeader
                    table = New ExtendedHeaderTable(tableArea, FwCode, Description, type)
                Case eCDBApplicationTable.DescriptorHeader
                    table = New DescriptorHeaderTable(tableArea, FwCode, Description, type)
                Case eCDBApplicationTable.AreaDescriptor
                    table = New AreaDescriptorTable(tableArea, FwCode, Description, type)
                Case eCDBApplicationTable.GlobalDescriptor
                    table = New GlobalDescriptorTable(tableArea, FwCode, Description, type)
                Case eCDBApplicationTable.CPsValuesTable
                    table = New CDBCpValueTable(tableArea, FwCode, Description, type)
                Case Else
                    table = New CDBApplicationTable(tableArea, FwCode, Description, type)
            End Select

            Return table
        End Function

        ''' <summary>
        ''' Uses the same slicing as the application overload, but every display table type becomes
        ''' a plain CDBDisplayTable.
        ''' </summary>
        Protected Overridable Function CreateCDBTable(ByVal area As Byte(), ByVal startIndex As Long, _
                                             ByVal length As Integer, ByVal type As eCDBDisplayTable) As CDBTable
            Dim table As CDBDisplayTable
            Dim tableArea As Byte()

            ReDim tableArea(length - 1)
            Array.Copy(area, startIndex, tableArea, 0, length)
            table = New CDBDisplayTable(tableArea, FwCode, Description, type)

            Return table

        End Function

        ''' <summary>
        ''' Wraps the given array as the whole table instead of slicing it. Only StandaloneHeader
        ''' and CPsValuesTable get dedicated classes here, so DistributedHeader and the descriptor
        ''' types become plain CDBApplicationTable on this path. The description comes from the
        ''' argument, not from the area.
        ''' </summary>
        Protected Overridable Function CreateCDBTable(ByVal table As Byte(), ByVal description As String, _
                                             ByVal type As eCDBApplicationTable) As CDBTable
            Dim newTable As CDBApplicationTable

            If type = eCDBApplicationTable.StandaloneHeader Then
                newTable = New CDBHeaderTable(table, FwCode, description, type)
            ElseIf type = eCDBApplicationTable.CPsValuesTable Then
                newTable = New CDBCpValueTable(table, FwCode, description, type)
            Else
                newTable = New CDBApplicationTable(table, FwCode, description, type)
            End If

            Return newTable
        End Function
#End Region

        ''' <summary>
        ''' Lets derived classes replace, after construction, the raw bytes that the base Area
        ''' returns.
        ''' </summary>
        Protected Friend Sub SetArea(ByVal area As Byte())
            maArea = area
        End Sub

    End Class
End Namespace
