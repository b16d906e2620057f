' Decodes raw byte buffers into trees of named, typed field values using a catalog access object,
' and encodes edited trees back into bytes. Converter owns the single catalog object. The nested
' collection and value classes read from it through their parent reference while they walk its
' Field cursor. A GetValue overload selects the type context (standard files or a program ID), the
' type or configuration type, and the raw data, then builds a StructuredValues tree. SetValue
' reselects the same context and type from the tree, writes each leaf back by field index, and
' reads the encoded bytes. Every catalog call is followed by a LastError check that raises
' LNXException.
Imports NLXTYPESDLLLib
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Nl access classto convert LonWorks types to VMF and vice versa.
''' </summary>
Public Class Converter : Implements IDisposable
  ''' <summary>
  ''' Passed to UnlockDLL in the constructor before the catalog is opened.
  ''' </summary>
  Private Const KEY As String = "AACA64B3-3448-11D3-AA4E-525405DE3A47"
  ''' <summary>
  ''' Passed as the key argument of UpdateCatalog by ImportCatalog.
  ''' </summary>
  Private Const CATALOG_KEY As String = "B281EF02-70A8-45bd-AEC4-3B42B4B0854F"
  ''' <summary>
  ''' Single catalog object shared by every nested StructuredValues and StructuredValue through
  ''' parent.moLNX. Its Field cursor is shared state, so tree building and updating must not
  ''' interleave.
  ''' </summary>
  Private moLNX As NLCatalogAccess
  Private bDisposed As Boolean = False

#Region "- Types -"
  Public Enum UnitFormats
    SI
    US
    Neuron
  End Enum

  Public Enum FieldType
    Nv
    CpT
  End Enum

  ''' <summary>
  ''' Ordered collection of the fields found at one nesting level of the current type, read from the
  ''' catalog when it is constructed.
  ''' </summary>
  Public Class StructuredValues
    Inherits ReadOnlyCollectionBase
    ''' <summary>
    ''' Friend so that the program-ID GetValue overload can overwrite the name after construction.
    ''' </summary>
    Friend mTypeName As String
    Private mTypeIndex As Int32
    Private mType As FieldType
    Private mProgramID As String
    Private mTypeScope As Char

    ''' <summary>
    ''' Walks the catalog's field list from the current Field position. It collects every following
    ''' field whose level is at least the child level, so deeper fields are consumed by the nested
    ''' StructuredValue constructors they trigger. Example: field 2 is a struct whose child is field
    ''' 3 at a deeper level, field 4 is back at field 2's level, and FieldsCount is 4. The nested
    ''' walk adds field 3, sees field 4's lower level and steps back to 3. The outer walk then adds
    ''' field 4 and stops because Field equals FieldsCount.
    ''' </summary>
    Friend Sub New(ByVal parent As Converter, ByVal isRoot As Boolean)
      Dim iLevel As Integer
      ' The program ID string starts with a marker character and then the scope character. For
      ' scope 3 and ID "ABC", the stored ID is "ABC" and the scope is Chr(3), which SetValue joins
      ' back into the same layout.
      If parent.moLNX.UsedProgramId <> String.Empty Then
        mProgramID = parent.moLNX.UsedProgramId.Substring(2)
        ' The scope character is kept so that the full program ID can be selected again.
        mTypeScope = parent.moLNX.UsedProgramId.Chars(1)
      End If
      If Convert.ToBoolean(parent.moLNX.IsCPT) Then
        mTypeIndex = parent.moLNX.Cpt
        mType = FieldType.CpT
        mTypeName = parent.moLNX.CptString
      Else
        mTypeIndex = parent.moLNX.Type
        mType = FieldType.Nv
        mTypeName = Nothing
      End If
      ' we need to lookup the field corresponding to the parent before reading the top level info
      If isRoot Then
        parent.moLNX.Field = 0
        iLevel = parent.moLNX.FieldLevel
      Else
        parent.moLNX.Field += 1
        iLevel = parent.moLNX.FieldLevel
        parent.moLNX.Field -= 1
      End If
      Do
        parent.moLNX.Field += 1
        ' A lower level means the field belongs to an enclosing struct, so the cursor is moved
        ' back one step. The caller's own increment then lands on that field.
        If parent.moLNX.FieldLevel < iLevel Then
          ' we reached the next level so stop
          parent.moLNX.Field -= 1
          Exit Sub
        Else
          ' The constructor reads at the current Field and, for Struct or Union, recursively
          ' advances Field past all of its children.
          Dim item As New StructuredValue(parent, parent.UnitFormat)
          InnerList.Add(item)
          If parent.moLNX.Field = parent.moLNX.FieldsCount Then
            'last field
            Exit Sub
          End If
        End If
      Loop While True
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As StructuredValue
      Get
        Return CType(InnerList.Item(index), StructuredValue)
      End Get
    End Property

    Public ReadOnly Property Name() As String
      Get
        Return mTypeName
      End Get
    End Property

    Friend ReadOnly Property TypeIndex() As Int32
      Get
        Return mTypeIndex
      End Get
    End Property

    Friend ReadOnly Property Type() As FieldType
      Get
        Return Me.mType
      End Get
    End Property

    Friend ReadOnly Property TypeScope() As Char
      Get
        Return mTypeScope
      End Get
    End Property

    ''' <summary>
    ''' Writes every leaf value back into the catalog by its recorded field index and recurses into
    ''' Struct and Union children. The catalog's type must already be selected, as SetValue does
    ''' before calling this.
    ''' </summary>
    Friend Sub Update(ByVal parent As Converter)
      Dim item As StructuredValue
      For Each item In InnerList
        Select Case item.Type
          Case StructuredValue.FieldType.Struct, StructuredValue.FieldType.Union
            ' items
            item.Items.Update(parent)
          Case Else
            parent.moLNX.Field = item.FieldIndex
            If parent.moLNX.LastError <> 0 Then
              Throw New LNXException(parent.moLNX)
            End If
            parent.moLNX.FieldValue = item.Value
            If parent.moLNX.LastError <> 0 Then
              Throw New LNXException(parent.moLNX)
            End If
        End Select
      Next
    End Sub

    ''' <summary>
    ''' Copies values from another tree of the same type index, pairing items by position. newData
    ''' must have at least as many top-level items as this collection.
    ''' </summary>
    Public Sub Update(ByVal newData As StructuredValues)
      Dim i As Integer
      Dim localItem As StructuredValue
      Dim newItem As StructuredValue
      If TypeIndex <> newData.TypeIndex Then
        Throw New LNXException("TypeIndexes are not equal, cannot update a structured value.")
      End If
      For Each localItem In InnerList
        newItem = newData(i)
        localItem.Update(newItem)
        i += 1
      Next
    End Sub

    ''' <summary>
    ''' True as soon as any direct item reports Mark. Falling off the getter yields False, including
    ''' for an empty collection.
    ''' </summary>
    Public ReadOnly Property Mark() As Boolean
      Get
        Dim item As StructuredValue
        For Each item In InnerList
          If item.Mark Then
            Return True
          End If
        Next
      End Get
    End Property

    Public Property ProgramID() As String
      Get
        Return mProgramID
      End Get
      Set(ByVal Value As String)
        mProgramID = Value
      End Set
    End Property
  End Class

  Public Class StructuredValue
    Public Enum FieldType
      [Long]
      [Double]
      [Enum]
      [Struct]
      [Union]
      [Unused]
    End Enum
    Private mName As String
    Private mType As FieldType
    Private mValue As Object
    Private mMin As Double
    Private mMax As Double
    Private mEnumValues As EnumValues
    Private mValues As StructuredValues
    Private mUnitOfMeasure As String
    Private mUnitFormats As String
    Private mFieldIndex As Integer
    Private mExtendedInfos As Boolean = True
    Private mMark As Boolean
    Private mUnitFormat As UnitFormats

    ''' <summary>
    ''' Captures the field at the catalog's current Field position. pSetupItem runs before the value
    ''' is read, so the unit format selection is already made when FieldValue is read.
    ''' </summary>
    Friend Sub New(ByVal parent As Converter, ByVal unitFormat As UnitFormats)
      mName = parent.moLNX.FieldName
      mType = parent.moLNX.FieldType
      mFieldIndex = parent.moLNX.Field
      ' Struct fields skip range and unit setup. All other types, including Union and Unused, get
      ' it.
      Select Case mType
        Case Is = FieldType.Struct
        Case Else
          Me.pSetupItem(parent, unitFormat)
      End Select
      Select Case mType
        Case FieldType.Enum
          mEnumValues = New EnumValues(parent.moLNX)
          mValue = parent.moLNX.FieldValue
        Case FieldType.Struct, FieldType.Union
          ' structure
          mValues = New StructuredValues(parent, False)
        Case Else
          ' A Double that the catalog flags as NaN is stored as Double.NaN instead of the raw
          ' catalog value.
          If TypeOf parent.moLNX.FieldValue Is Double AndAlso _
            parent.moLNX.GetFieldNaN Then
            mValue = Double.NaN
          Else
            mValue = parent.moLNX.FieldValue
          End If
      End Select
    End Sub

    Public ReadOnly Property Name() As String
      Get
        Return mName
      End Get
    End Property
    ''' <summary>
    ''' returns the type of field
    ''' </summary>
    ''' <remarks>
    ''' The type can be <see cref="StructuredValue.FieldType.[Long]">Long</see>,<see cref="StructuredValue.FieldType.[Double]">Double</see>,<see cref="StructuredValue.FieldType.[Enum]">Enum</see>,<see cref="StructuredValue.FieldType.[Struct]">Struct</see>
    ''' </remarks>
    Public ReadOnly Property Type() As FieldType
      Get
        Return Me.mType
      End Get
    End Property

    Public ReadOnly Property TypeName() As String
      Get
        Return mType.ToString()
      End Get
    End Property

    ''' <summary>
    ''' Only Long, Double and Enum fields carry a value, because they precede Struct in the enum
    ''' order. For Struct, Union and Unused the getter returns Nothing and the setter ignores the
    ''' assignment.
    ''' </summary>
    Public Property Value() As Object
      Get
        If Type < FieldType.Struct Then
          Return mValue
        End If
      End Get
      Set(ByVal Value As Object)
        If Type < FieldType.Struct Then
          mValue = Value
        End If
      End Set
    End Property

    Public ReadOnly Property Min() As Double
      Get
        Return mMin
      End Get
    End Property

    Public ReadOnly Property Max() As Double
      Get
        Return mMax
      End Get
    End Property

    Public ReadOnly Property Items() As StructuredValues
      Get
        Return mValues
      End Get
    End Property

    Public ReadOnly Property Enums() As EnumValues
      Get
        Return mEnumValues
      End Get
    End Property

    Public ReadOnly Property UnitOfMeasure() As String
      Get
        Return mUnitOfMeasure
      End Get
    End Property

    ''' <summary>
    ''' returns the format of the unit
    ''' </summary>
    ''' <remarks>
    ''' <see cref="UnitFormats.SI">SI</see>, <see cref="UnitFormats.US">USA</see>
    ''' </remarks>
    Public ReadOnly Property UnitFormat() As String
      Get
        Return mUnitFormats
      End Get
    End Property
    ''' <summary>
    ''' Internal property to get the field index in the fieldvalue
    ''' </summary>
    ''' <remarks>
    ''' <seealso cref="NLCatalogAccess.Field">NLCatalogAccess.Field</seealso>
    ''' </remarks>
    Friend ReadOnly Property FieldIndex() As Integer
      Get
        Return mFieldIndex
      End Get
    End Property
    ''' <summary>
    ''' Set this propery to false if you want only values
    ''' </summary>
    Public Property ExtendedInfos() As Boolean
      Get
        Return mExtendedInfos
      End Get
      Set(ByVal Value As Boolean)
        mExtendedInfos = Value
      End Set
    End Property

    ''' <summary>
    ''' A set mark is returned directly. Otherwise the getter reports True if any child reports it,
    ''' and False for leaves or when no child is marked.
    ''' </summary>
    Public Property Mark() As Boolean
      Get
        If mMark Then
          ' already computed
          Return mMark
        End If
        If Not Items Is Nothing Then
          For Each item As StructuredValue In Items
            If item.Mark Then
              Return True
            End If
          Next
        End If
      End Get
      Set(ByVal Value As Boolean)
        mMark = Value
      End Set
    End Property

    ''' <summary>
    ''' Enums map to their member name, and numbers use "N" for Double or "N0" for Long, with the
    ''' unit appended when ExtendedInfos is True. Unused gives "Not used". Struct and Union leave
    ''' retval unassigned and return Nothing.
    ''' </summary>
    Public Overrides Function ToString() As String
      Dim retval As String
      Dim f As String
      Select Case Type
        Case FieldType.Enum
          Return Enums.NameFromValue(Convert.ToInt32(Value))
        Case FieldType.Long, FieldType.Double
          f = Convert.ToString(IIf(Type = FieldType.Double, "N", "N0"))
          If ExtendedInfos Then
            retval = String.Format("{0} {1}", _
              Convert.ToDouble(Value).ToString(f), UnitOfMeasure)
          Else
            retval = String.Format("{0}", _
              Convert.ToDouble(Value).ToString(f))
          End If
        Case FieldType.Unused
          retval = "Not used"
      End Select
      Return retval
    End Function

    ''' <summary>
    ''' Compatible means the same type and the same Min and Max. For enums, member names must also
    ''' match position by position, over this item's member count.
    ''' </summary>
    Public Function IsEditCompatible(ByVal item As StructuredValue) As Boolean
      If Type <> item.Type OrElse Not (Min = item.Min AndAlso _
          Max = item.Max) Then
        Return False
      ElseIf Type = FieldType.Enum Then
        For index As Integer = 0 To Enums.Count - 1
          If Enums(index).Name <> item.Enums(index).Name Then
            Return False
          End If
        Next
      End If
      Return True
    End Function

    Public ReadOnly Property ItemUnitFormat() As UnitFormats
      Get
        Return mUnitFormat
      End Get
    End Property

    ''' <summary>
    ''' For a Struct whose value is Nothing, children are updated by position. Any other
    ''' Nothing-valued field returns immediately without touching children. Leaves copy a differing
    ''' value. When the unit format differs, they also take the new range, unit format and unit of
    ''' measure.
    ''' </summary>
    Friend Sub Update(ByVal newData As StructuredValue)
      Dim i As Integer
      If Me.Value Is Nothing Then
        If Type = FieldType.Struct Then
          ' update items
          If Not Items Is Nothing Then
            For Each item As StructuredValue In Items
              item.Update(newData.Items(i))
              i += 1
            Next
          End If
        Else
          ' nothing to update
          Exit Sub
        End If
      Else
        If Not Value.Equals(newData.Value) Then
          Value = newData.Value
        End If
        If ItemUnitFormat <> newData.ItemUnitFormat Then
          ' update format and unit
          With newData
            mMin = .Min
            mMax = .Max
            mUnitFormat = .ItemUnitFormat
            mUnitFormats = .UnitFormat
            mUnitOfMeasure = .UnitOfMeasure
          End With
        End If
      End If
      ' Runs for every item that has children and has not exited above, so Struct children are
      ' visited here as well as in the loop above.
      If Not Items Is Nothing Then
        Items.Update(newData.Items)
      End If
    End Sub

    ''' <summary>
    ''' Reads the range into min and value, where value holds the maximum, unless the field is
    ''' Unused. SI and US select the catalog's format and record its format string. Neuron selects
    ''' nothing, leaving mUnitFormat at its default of SI and mUnitFormats as Nothing.
    ''' </summary>
    Private Sub pSetupItem(ByVal parent As Converter, ByVal unitFormat As UnitFormats)
      Dim value As Object
      Dim min As Object
      If mType <> FieldType.Unused Then
        parent.moLNX.FieldRange(min, value)
        mMin = Convert.ToDouble(min)
        mMax = Convert.ToDouble(value)
      End If
      mUnitOfMeasure = parent.moLNX.FieldUnit
      Select Case unitFormat
        Case UnitFormats.SI
          parent.moLNX.SelectFormatSI()
          mUnitFormats = parent.moLNX.GetCurrentFormat(NLX_eTypeFormat.NLX_efmtCri)
          mUnitFormat = UnitFormats.SI
        Case UnitFormats.US
          parent.moLNX.SelectFormatUS()
          mUnitFormats = parent.moLNX.GetCurrentFormat(NLX_eTypeFormat.NLX_efmtUS)
          mUnitFormat = UnitFormats.US
      End Select
    End Sub

  End Class

  Public Class EnumValues
    Inherits ReadOnlyCollectionBase

    ''' <summary>
    ''' Reads the enum members of the catalog's current field with 1-based indexes. EnumMember
    ''' returns the name and fills value. A count of zero yields an empty collection.
    ''' </summary>
    Friend Sub New(ByVal baseNlx As NLCatalogAccess)
      Dim value As Integer
      Dim name As String
      Dim loop1 As Integer
      Dim count As Integer = baseNlx.EnumMembersNumber
      For loop1 = 1 To count
        name = baseNlx.EnumMember(loop1, value)
        InnerList.Add(New EnumValue(value, name))
      Next
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As EnumValue
      Get
        Return CType(InnerList.Item(index), EnumValue)
      End Get
    End Property

    ''' <summary>
    ''' Falls back to the decimal text of the value. For example, 7 with no matching member gives
    ''' "7".
    ''' </summary>
    Friend Function NameFromValue(ByVal value As Integer) As String
      For Each item As EnumValue In InnerList
        If item.Value = value Then
          Return item.Name
        End If
      Next
      Return value.ToString
    End Function
  End Class

  Public Class EnumValue
    Private mName As String
    Private mValue As Integer

    Friend Sub New(ByVal value As Integer, ByVal name As String)
      Me.mName = name
      Me.mValue = value
    End Sub

    Public ReadOnly Property Name() As String
      Get
        Return mName
      End Get
    End Property

    Public ReadOnly Property Value() As Integer
      Get
        Return mValue
      End Get
    End Property

    Public Overrides Function ToString() As String
      Return mName
    End Function
  End Class

#End Region

#Region "- New -"
  ''' <summary>
  ''' Checks that the catalog file exists under path, then creates, unlocks and opens the catalog
  ''' object. Any failure inside the Try, including an LNXException, is rethrown as an
  ''' ApplicationException whose message joins a fixed prefix and the inner message with a line
  ''' break.
  ''' </summary>
  Public Sub New(ByVal path As String, ByVal catalog As String)
    Dim name As String = System.IO.Path.Combine(path, catalog)
    If Not File.Exists(name) Then
      Throw New FileNotFoundException("catalog file not found.", _
        name)
    End If
    Try
      moLNX = New NLCatalogAccessClass
      With moLNX
        .CatalogDirectory = path
        .CatalogFile = catalog
        .UnlockDLL(KEY)
        .OpenCatalog()
        If .LastError <> 0 Then
          Throw New LNXException(moLNX)
        End If
      End With
    Catch ex As Exception
      Throw New ApplicationException(String.Format("{0}{1}{2}", _
        "Error initializing NLX object", vbCrLf, ex.Message))
    End Try
  End Sub

  Public Sub New(ByVal path As String, ByVal catalog As String, _
    ByVal unitFormat As UnitFormats)
    ' Opens the catalog first, because the UnitFormat setter writes to the catalog object.
    Me.New(path, catalog)
    Me.UnitFormat = unitFormat
  End Sub
#End Region

#Region "- Dispose -"
  ''' <summary>
  ''' The flag is set before the work, so repeated Dispose or Close calls do nothing. Errors while
  ''' closing are swallowed apart from a debug assertion.
  ''' </summary>
  Protected Overridable Overloads Sub Dispose(ByVal bDisposing As Boolean)
    If Not bDisposed Then
      bDisposed = True
      If bDisposing Then
        Try
          ' A COM True converts to -1, so negating it gives 1 when the catalog is open.
          If -CType(moLNX.CatalogIsOpened, Integer) = 1 Then
            moLNX.CloseCatalog()
          End If
        Catch ex As Exception
          Debug.Assert(False, "error in close catalog " & ex.Message)
        End Try
      End If
    End If
  End Sub

  Public Overloads Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
  End Sub

  Public Sub Close()
    Dispose(True)
  End Sub
#End Region

#Region "- Properties -"

  ''' <summary>
  ''' Maps the catalog's default format scheme. Any other scheme makes the getter return the default
  ''' value, SI, and the setter ignores Neuron.
  ''' </summary>
  Public Property UnitFormat() As UnitFormats
    Get
      Select Case moLNX.DefaultFormatScheme
        Case NLX_defaultformatsheme.NLX_dfsSI
          Return UnitFormats.SI
        Case NLX_defaultformatsheme.NLX_dfsUS
          Return UnitFormats.US
      End Select
    End Get
    Set(ByVal Value As UnitFormats)
      Select Case Value
        Case UnitFormats.SI
          moLNX.DefaultFormatScheme = NLX_defaultformatsheme.NLX_dfsSI
        Case UnitFormats.US
          moLNX.DefaultFormatScheme = NLX_defaultformatsheme.NLX_dfsUS
      End Select
    End Set
  End Property

  ''' <summary>
  ''' Selects the standard type files, sets the configuration type and then the network variable
  ''' type, and loads rawData before building the tree.
  ''' </summary>
  Public Function GetValue(ByVal programID As String, ByVal typeScope As Integer, _
    ByVal typeIndex As Integer, ByVal nvLonType As Integer, _
    ByVal nvLonIndex As Integer, ByVal rawData() As Byte) _
    As Converter.StructuredValues
    ' remove all infos from the catalog
    moLNX.UseStandardTypeFiles()
    If moLNX.LastError <> 0 Then Throw New LNXException(moLNX)
    ' init type
    moLNX.Cpt = typeIndex
    ' The name joins the configuration type's string and nvLonIndex with an underscore. For
    ' example, "X" and 3 give "X_3". It replaces the name the constructor derived.
    Dim strSNVT As String = String.Format("{0}_{1}", _
        moLNX.CptString, nvLonIndex)
    If moLNX.LastError <> 0 Then Throw New LNXException(moLNX)
    moLNX.Type = nvLonType
    If moLNX.LastError <> 0 Then Throw New LNXException(moLNX)
    moLNX.SetValue(rawData)
    If moLNX.LastError <> 0 Then Throw New LNXException(moLNX)
    ' get struct infos
    Dim values As New StructuredValues(Me, True)
    values.mTypeName = strSNVT
    Return values
  End Function

  ''' <summary>
  ''' Resets to the standard type files, then selects either a network variable type or a
  ''' configuration type by index before loading rawData.
  ''' </summary>
  Public Function GetValue(ByVal type As FieldType, ByVal typeIndex As Int32, _
    ByVal rawData() As Byte) As StructuredValues
    ' remove all infos from the catalog
    moLNX.UseStandardTypeFiles()
    If moLNX.LastError <> 0 Then Throw New LNXException(moLNX)
    ' init type
    If type = FieldType.Nv Then
      moLNX.Type = typeIndex
    Else
      moLNX.Cpt = typeIndex
    End If
    If moLNX.LastError <> 0 Then Throw New LNXException(moLNX)
    moLNX.SetValue(rawData)
    If moLNX.LastError <> 0 Then Throw New LNXException(moLNX)
    ' get struct infos
    Return New StructuredValues(Me, True)

  End Function

  ''' <summary>
  ''' Validates by selecting the program ID and scope in the catalog. On success, that selection
  ''' stays active for later calls.
  ''' </summary>
  Public Function IsAKnownProgramIDScope(ByVal programID As String,
  ByVal typeScope As Integer) As Boolean
    moLNX.UsedProgramId = Convert.ToChar(255) _
      & Convert.ToChar(typeScope) & programID
    If moLNX.LastError <> 0 Then
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' Builds the program ID string from a marker character, the scope character and the ID.
  ''' StructuredValues later splits it back by position.
  ''' </summary>
  Public Function GetValue(ByVal type As FieldType, ByVal typeIndex As Int32, _
  ByVal programID As String, ByVal typeScope As Integer, _
  ByVal rawData() As Byte) As StructuredValues
    ' remove all infos from the catalog
    moLNX.UsedProgramId = Convert.ToChar(255) _
      & Convert.ToChar(typeScope) & programID
    If moLNX.LastError <> 0 Then Throw New LNXException(moLNX)
    ' init type
    If type = FieldType.Nv Then
      moLNX.Type = typeIndex
    Else
      moLNX.Cpt = typeIndex
    End If
    If moLNX.LastError <> 0 Then Throw New LNXException(moLNX)
    moLNX.SetValue(rawData)
    If moLNX.LastError <> 0 Then Throw New LNXException(moLNX)
    ' get struct infos
    Return New StructuredValues(Me, True)
  End Function


  ''' <summary>
  ''' An empty or Nothing ProgramID reselects the standard type files. Otherwise the program ID
  ''' string is rebuilt from the stored scope and ID. After the type is selected, every leaf is
  ''' written and the encoded bytes are read into retVal.
  ''' </summary>
  Public Function SetValue(ByVal source As StructuredValues) As Byte()
    If source.ProgramID = String.Empty Then
      moLNX.UseStandardTypeFiles()
    Else
      moLNX.UsedProgramId = Convert.ToChar(255) & source.TypeScope & source.ProgramID
    End If
    ' init type
    If source.Type = FieldType.Nv Then
      moLNX.Type = source.TypeIndex
    End If
    If source.Type = FieldType.CpT Then
      moLNX.Cpt = source.TypeIndex
    End If
    If moLNX.LastError <> 0 Then Throw New LNXException(moLNX)
    ' update structure
    source.Update(Me)
    Dim retVal() As Byte
    moLNX.GetValue(retVal)
    If moLNX.LastError <> 0 Then Throw New LNXException(moLNX)
    Return retVal
  End Function

  ''' <summary>
  ''' Requires lcadrf32.dll beside the executing assembly. It passes the list file's directory as
  ''' the type directory to UpdateCatalog and turns a positive return code into an LNXException with
  ''' the matching text.
  ''' </summary>
  Public Shared Sub ImportCatalog(ByVal listFile As String, ByVal catalogPath As String)
    Dim resourcesDir As String = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
    resourcesDir = Path.Combine(resourcesDir, "lcadrf32.dll")
    If Not File.Exists(resourcesDir) Then
      Throw New FileNotFoundException(String.Format("File LCADRF32.dll not found in {0}", resourcesDir))
    End If
    Dim s As String = Path.GetDirectoryName(listFile)
    Dim err As Long = UpdateCatalog(CATALOG_KEY, s, listFile, catalogPath)
    If err > 0 Then
      Dim sError As String
      ' Codes 1 to 12 have messages. Any other positive code leaves sError as Nothing.
      Select Case err
        Case 1
          sError = "Error initializing executable"
        Case 2
          sError = "Bad resource files directory passed as parameter in UpdateCatalog method"
        Case 3
          sError = "Bad List file passed as parameter in UpdateCatalog method"
        Case 4
          sError = "Error opening list file"
        Case 5
          sError = "Bad line format in list file"
        Case 6
          sError = "List file is empty"
        Case 7
          sError = "Bad catalog path passed as parameter in UpdateCatalog method"
        Case 8
          sError = "Error opening catalog (in edition mode)"
        Case 9
          sError = "Error removing file from catalog"
        Case 10
          sError = "Error removing empty directory from catalog"
        Case 11
          sError = "Error adding new directory in catalog"
        Case 12
          sError = "The key passed in UpdateCatalog method is not correct"
      End Select
      Throw New LNXException(sError)
    End If
  End Sub

  ''' <summary>
  ''' Native entry point that updates a catalog from a list file and returns 0 or an error code
  ''' mapped in ImportCatalog.
  ''' </summary>
  <DllImport("NLUpdateCatalog.dll", EntryPoint:="UpdateCatalog")> _
  Private Shared Function UpdateCatalog(ByVal key As String, _
   ByVal typeDirectory As String, _
   ByVal listFile As String, _
   ByVal catalogPath As String) _
  As Integer
  End Function

#End Region
End Class

''' <summary>
''' Raised for catalog errors, carrying either the catalog's LastErrorString or a given message.
''' </summary>
Public Class LNXException : Inherits Exception
  Friend Sub New(ByVal Lnx As NLCatalogAccess)
    MyBase.New(Lnx.LastErrorString)
  End Sub

  Friend Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub
End Class
