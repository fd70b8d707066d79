' Shared helpers that work on entity objects through reflection. One group builds, compiles and
' instantiates a class whose properties mirror a data reader's columns. Another group finds,
' filters and removes items in generic lists by comparing a named property against values or
' stField conditions. A third group reads and writes single properties, converting strings to the
' property's type. The last group serializes entities to XML and back with matching property
' rules, and reads and writes text files and streams. All property access goes through the runtime
' type of the object, so late-bound and dynamically compiled objects work as well as typed ones.
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.ComponentModel.Design
Imports System.Reflection
Imports System.Xml

Imports System.Text

Namespace Utils

  Public Class Common

#Region "Enum's"

    ''' <summary>
    ''' Byte-backed event identifiers numbered 1 to 10; proSet_Value converts values to Byte for
    ''' enum properties, which fits enums with this underlying type.
    ''' </summary>
    Public Enum ClientEvents As Byte
      On_Click = 1
      On_Keypress = 2
      On_Blur = 3
      On_Change = 4
      On_Focus = 5
      On_MouseOver = 6
      On_KeyDown = 7
      On_KeyUp = 8
      On_MouseOut = 9
      On_DblClick = 10
    End Enum

    Public Enum LogicalOperators As Integer
      None = 0
      [And] = 1
      [OR] = 2
    End Enum

    ''' <summary>
    ''' Comparison kinds carried by stField; the multi-condition funGet_Index and funGet_SubList
    ''' overloads evaluate Equal, Different, Likes, NotLikes and the four ordered comparisons.
    ''' </summary>
    Public Enum Operators As Integer
      Equal = 0
      Different = 1
      Likes = 2
      NotLikes = 3
      HigherThan = 4
      HigherOrEqualThan = 5
      LowerThan = 6
      LowerOrEqualThan = 7
      Between = 8
      [In] = 9
      NotIn = 10
      [Null] = 11
      NotNull = 12
    End Enum

    Public Enum DefaultData As Integer
      Unselected = 1
      All = 2
      None = 3
    End Enum
#End Region

#Region "Structures"

    ''' <summary>
    ''' One filter condition: the property named by FieldName on each entity is compared with
    ''' FieldValue using Operator. The constructor defaults Operator to Equal and LogicalOperator to
    ''' None, so New stField("Id", 5) builds an equality test.
    ''' </summary>
    Public Structure stField
      Public FieldName As String
      Public FieldValue As Object
      Public FieldValue2 As Object
      Public [Alias] As String
      Public [Operator] As Common.Operators
      Public LogicalOperator As Common.LogicalOperators

      Sub New(ByVal p_strName As String, ByVal p_objValue As Object, Optional ByVal p_strAlias As String = Nothing, Optional ByVal p_objOperator As Common.Operators = Common.Operators.Equal, Optional ByVal p_objLogicalOperator As Common.LogicalOperators = Common.LogicalOperators.None)

        With Me
          .FieldName = p_strName
          .FieldValue = p_objValue
          .Alias = p_strAlias
          .Operator = p_objOperator
          .LogicalOperator = p_objLogicalOperator
        End With
      End Sub
    End Structure

#End Region

#Region "Entities"

    ''' <summary>
    ''' Builds a serializable class with one backing field and one public property per column of the
    ''' reader's schema. It writes the class as VB source to a temporary file, compiles it in memory
    ''' and returns a new instance as Object, or Nothing when the compiler reports errors. Only the
    ''' schema is read, so the reader's rows are not consumed. Values must then be set by
    ''' reflection, for example with proSet_Value.
    ''' </summary>
    Public Shared Function funGet_DynamicEntity(ByVal p_drReader As IDataReader, ByVal p_strNameSpace As String, ByVal p_strClassName As String) As Object
      Dim _namespace As New CodeDom.CodeNamespace(p_strNameSpace)
      Dim _class As New CodeDom.CodeTypeDeclaration(p_strClassName)
      Dim _object As Object = Nothing
      Dim _path As String = Nothing
      Dim _streamWriter As StreamWriter = Nothing

      Try
        'generate class 
        Dim _time As String = Now.Ticks.ToString & "_" & Guid.NewGuid.ToString("N")
        ' The Resources\Temp folder under the application base directory must already exist,
        ' because FileStream does not create folders. Ticks and a new Guid give each call its own
        ' file name.
        _path = AppDomain.CurrentDomain.BaseDirectory & "\Resources\Temp\Classes_" & _time & ".vb"
        'create a temp file
        _streamWriter = New StreamWriter(New FileStream(_path, FileMode.Create))
        ' The same provider instance both writes the source text and compiles it, so generated and
        ' compiled syntax are both VB.
        Dim _cVBCodeProvider As New VBCodeProvider()
        _namespace.Types.Add(_class)

        'atributtes

        Dim _atribute As New CodeDom.CodeAttributeDeclaration("System.Serializable") 'serializabla class
        ' Marks the generated class Serializable so its instances can pass through serializers
        ' that require that attribute.
        _class.CustomAttributes.Add(_atribute)
        _class.IsClass = True

        'constructor
        Dim _codeMetodReferenceExpression As New CodeDom.CodeMethodReferenceExpression
        _codeMetodReferenceExpression.MethodName = "New"

        Dim _codeMetodInvokeExpression As New CodeDom.CodeMethodInvokeExpression
        _codeMetodInvokeExpression.Method = _codeMetodReferenceExpression

        Dim _contructor As New CodeDom.CodeConstructor()
        _contructor.Attributes = CodeDom.MemberAttributes.Public
        _contructor.Statements.Add(_codeMetodInvokeExpression)

        _class.Members.Add(_contructor)

        Dim _mainMethod As New CodeDom.CodeMemberMethod
        _mainMethod.Name = "New"
        _mainMethod.ReturnType = New CodeDom.CodeTypeReference(GetType(Void))
        _class.Members.Add(_mainMethod)

        Dim _entryPoint As New CodeDom.CodeEntryPointMethod()
        _class.Members.Add(_entryPoint)

        'properties
        Dim _propertyName As String
        Dim _cField As CodeDom.CodeMemberField
        Dim _cProperty As CodeDom.CodeMemberProperty
        Dim _dataType As Type

        ' Each schema row describes one result column. For example, a column "First Name" of type
        ' String becomes field _First_Name As System.String and property First_Name.
        For Each _dataRowSchema As DataRow In p_drReader.GetSchemaTable.Rows
          ' A computed column has no base column name and keeps the name the reader gives it.
          _propertyName = If(IsDBNull(_dataRowSchema("BaseColumnName")), _dataRowSchema("ColumnName"), _dataRowSchema("BaseColumnName"))
          _propertyName = _propertyName.Replace(" ", "_") 'convert empty spaces to Underscore spaces '_'
          _dataType = _dataRowSchema("DataType") 'get cardinal dataType
          ' The backing field takes the property name with a leading underscore, and the getter
          ' and setter below refer to it by that same string, so the two names must stay in step.
          _cField = New CodeDom.CodeMemberField(New CodeDom.CodeTypeReference(_dataType.FullName), "_" & _propertyName)
          _class.Members.Add(_cField)

          _cProperty = New CodeDom.CodeMemberProperty()
          _cProperty.Name = _propertyName
          _cProperty.Type = New CodeDom.CodeTypeReference(_dataType.FullName)
          _cProperty.Attributes = CodeDom.MemberAttributes.Public

          ' The getter returns Me._Name and the setter assigns the incoming Value to it, giving a
          ' plain read/write property.
          _cProperty.GetStatements.Add(New CodeDom.CodeMethodReturnStatement(New CodeDom.CodeFieldReferenceExpression(New CodeDom.CodeThisReferenceExpression(), "_" & _propertyName)))
          _cProperty.SetStatements.Add(New CodeDom.CodeAssignStatement(New CodeDom.CodeFieldReferenceExpression(New CodeDom.CodeThisReferenceExpression(), "_" & _propertyName), New CodeDom.CodePropertySetValueReferenceExpression()))

          _class.Members.Add(_cProperty)
        Next

        ' The writer is closed right after generation so that all text is flushed and the file
        ' handle is released before the compiler opens the same path.
        _cVBCodeProvider.GenerateCodeFromNamespace(_namespace, _streamWriter, Nothing)
        _streamWriter.Close()
        _streamWriter.Dispose()

        Dim _compilerParameters As New CodeDom.Compiler.CompilerParameters
        ' Only system.dll is referenced, so each column DataType must resolve from that assembly
        ' or mscorlib, or compilation fails and Nothing is returned.
        _compilerParameters.ReferencedAssemblies.Add("system.dll")
        ' The compiled assembly stays in memory only; the temporary .vb file is the only thing
        ' written to disk.
        _compilerParameters.GenerateInMemory = True
        Dim _compilerResults As CodeDom.Compiler.CompilerResults = _cVBCodeProvider.CompileAssemblyFromFile(_compilerParameters, _path)

        If Not _compilerResults.Errors.HasErrors Then
          Dim _assembly As Assembly = _compilerResults.CompiledAssembly
          ' The type is looked up by its full name, namespace plus class, which is how the
          ' namespace and class were declared above.
          _object = _assembly.CreateInstance(p_strNameSpace & "." & p_strClassName)
        End If
        ' A failure to delete the temporary file is ignored, so a file that cannot be deleted does
        ' not stop the instance from being returned.
        Try : System.IO.File.Delete(_path) : Catch ex As Exception : End Try
      Catch ex As Exception
        _object = Nothing
        ' On any failure the writer is released and the temporary file removed before the
        ' exception is passed on.
        If _streamWriter IsNot Nothing Then _streamWriter.Dispose()
        If File.Exists(_path) Then File.Delete(_path)
        Throw ex
      End Try

      Return _object
    End Function
#End Region

#Region "Subs & Functions"

#Region "Entities"

    ''' <summary>
    ''' Returns the position of the first item whose named property equals p_objValue, or -1 for a
    ''' Nothing or empty list or when no item matches. The property is resolved once from the first
    ''' item's runtime type, so every item must share that type. The comparison is VB late-bound
    ''' Object equality, which converts mixed operand types before comparing.
    ''' </summary>
    Public Shared Function funGet_Index(Of T)(ByVal p_lstEntities As List(Of T), ByVal p_strFieldName As String, ByVal p_objValue As Object) As Integer
      Dim _intIndex As Integer = -1
      Dim _type As Type
      Dim _propertyInfo As PropertyInfo

      If p_lstEntities IsNot Nothing AndAlso p_lstEntities.Count > 0 Then
        _type = p_lstEntities.Item(0).GetType
        _propertyInfo = _type.GetProperty(p_strFieldName)

        For _intCont As Integer = 0 To p_lstEntities.Count - 1
          If p_objValue = _propertyInfo.GetValue(p_lstEntities.Item(_intCont), Nothing) Then
            _intIndex = _intCont
            Exit For
          End If
        Next
      End If

      Return _intIndex
    End Function

    ''' <summary>
    ''' Multi-condition version: an item matches only when every condition passes, and the first
    ''' matching index is returned. With no conditions, UBound gives -1, the inner loop does not
    ''' run, and index 0 is returned for any non-empty list.
    ''' </summary>
    Public Shared Function funGet_Index(Of T)(ByVal p_lstEntities As List(Of T), ByVal ParamArray p_stField As stField()) As Integer
      Dim _intIndex As Integer = -1
      Dim _type As Type
      Dim _propertyInfo As PropertyInfo
      Dim _bolResult As Boolean

      If p_lstEntities IsNot Nothing AndAlso p_lstEntities.Count > 0 Then
        _type = p_lstEntities.Item(0).GetType

        For _intCont1 As Integer = 0 To p_lstEntities.Count - 1
          _bolResult = True

          For _intCont2 As Integer = 0 To UBound(p_stField)
            _propertyInfo = _type.GetProperty(p_stField(_intCont2).FieldName)

            ' Ordered operators keep the entity's value on the left, so HigherThan with FieldValue
            ' 10 passes for a property value of 11 and fails for 10.
            Select Case p_stField(_intCont2).Operator
              Case Operators.Equal
                If Not (p_stField(_intCont2).FieldValue = _propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing)) Then
                  _bolResult = False
                End If
              Case Operators.Different
                If Not (p_stField(_intCont2).FieldValue <> _propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing)) Then
                  _bolResult = False
                End If
              Case Operators.HigherOrEqualThan
                If Not (_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing) >= p_stField(_intCont2).FieldValue) Then
                  _bolResult = False
                End If
              Case Operators.HigherThan
                If Not (_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing) > p_stField(_intCont2).FieldValue) Then
                  _bolResult = False
                End If
              ' Likes lowercases both sides and wraps the search text in asterisks, giving a
              ' case-insensitive substring test. For example "Hello World" with "WOR" becomes
              ' "hello world" Like "*wor*", which is True. Characters such as ?, # and [ in the
              ' search text still act as Like pattern characters.
              Case Operators.Likes
                If Not (CStr(_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing)).ToLower() Like "*" & CStr(p_stField(_intCont2).FieldValue).ToLower & "*") Then
                  _bolResult = False
                End If
              Case Operators.LowerOrEqualThan
                If Not (_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing) <= p_stField(_intCont2).FieldValue) Then
                  _bolResult = False
                End If
              Case Operators.LowerThan
                If Not (_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing) < p_stField(_intCont2).FieldValue) Then
                  _bolResult = False
                End If
              ' NotLikes uses the same lowercased wildcard pattern and rejects the item when the
              ' pattern matches.
              Case Operators.NotLikes
                If CStr(_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing)).ToLower() Like "*" & CStr(p_stField(_intCont2).FieldValue).ToLower & "*" Then
                  _bolResult = False
                End If
            End Select
          Next

          ' Later conditions are still evaluated after one fails; only the combined flag decides
          ' the match.
          If _bolResult Then
            _intIndex = _intCont1
            Exit For
          End If
        Next
      End If

      Return _intIndex
    End Function

    ''' <summary>
    ''' Returns a new list holding every item whose named property equals p_objValue, in the
    ''' original order. The source list is not changed, and a Nothing or empty source gives an empty
    ''' list.
    ''' </summary>
    Public Shared Function funGet_SubList(Of T)(ByVal p_lstEntities As List(Of T), ByVal p_strFieldName As String, ByVal p_objValue As Object) As List(Of T)
      Dim _lstResults As New List(Of T)
      Dim _type As Type
      Dim _propertyInfo As PropertyInfo

      If p_lstEntities IsNot Nothing AndAlso p_lstEntities.Count > 0 Then
        _type = p_lstEntities.Item(0).GetType
        _propertyInfo = _type.GetProperty(p_strFieldName)

        For _intCont As Integer = 0 To p_lstEntities.Count - 1
          If p_objValue = _propertyInfo.GetValue(p_lstEntities.Item(_intCont), Nothing) Then
            _lstResults.Add(p_lstEntities.Item(_intCont))
          End If
        Next
      End If

      Return _lstResults
    End Function

    ''' <summary>
    ''' ParamArray version of the multi-condition filter: it keeps every item that passes all
    ''' conditions, and with no conditions every item is kept.
    ''' </summary>
    Public Shared Function funGet_SubList(Of T)(ByVal p_lstEntities As List(Of T), ByVal ParamArray p_stField As stField()) As List(Of T)
      Dim _lstResults As New List(Of T)
      Dim _type As Type
      Dim _propertyInfo As PropertyInfo
      Dim _bolResult As Boolean

      If p_lstEntities IsNot Nothing AndAlso p_lstEntities.Count > 0 Then
        _type = p_lstEntities.Item(0).GetType

        For _intCont1 As Integer = 0 To p_lstEntities.Count - 1
          _bolResult = True

          For _intCont2 As Integer = 0 To UBound(p_stField)
            _propertyInfo = _type.GetProperty(p_stField(_intCont2).FieldName)

            Select Case p_stField(_intCont2).Operator
              Case Operators.Equal
                If Not (p_stField(_intCont2).FieldValue = _propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing)) Then
                  _bolResult = False
                End If
              Case Operators.Different
                If Not (p_stField(_intCont2).FieldValue <> _propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing)) Then
                  _bolResult = False
                End If
              Case Operators.HigherOrEqualThan
                If Not (_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing) >= p_stField(_intCont2).FieldValue) Then
                  _bolResult = False
                End If
              Case Operators.HigherThan
                If Not (_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing) > p_stField(_intCont2).FieldValue) Then
                  _bolResult = False
                End If
              Case Operators.Likes
                If Not (CStr(_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing)).ToLower() Like "*" & CStr(p_stField(_intCont2).FieldValue).ToLower & "*") Then
                  _bolResult = False
                End If
              Case Operators.LowerOrEqualThan
                If Not (_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing) <= p_stField(_intCont2).FieldValue) Then
                  _bolResult = False
                End If
              Case Operators.LowerThan
                If Not (_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing) < p_stField(_intCont2).FieldValue) Then
                  _bolResult = False
                End If
              Case Operators.NotLikes
                If CStr(_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing)).ToLower() Like "*" & CStr(p_stField(_intCont2).FieldValue).ToLower & "*" Then
                  _bolResult = False
                End If
            End Select
          Next

          If _bolResult Then _lstResults.Add(p_lstEntities.Item(_intCont1))
        Next
      End If

      Return _lstResults
    End Function

    ''' <summary>
    ''' Same filter as the ParamArray overload, but takes the conditions as a List. This lets
    ''' callers build the condition set at run time.
    ''' </summary>
    Public Shared Function funGet_SubList(Of T)(ByVal p_lstEntities As List(Of T), ByVal p_lstField As List(Of stField)) As List(Of T)
      Dim _lstResults As New List(Of T)
      Dim _type As Type
      Dim _propertyInfo As PropertyInfo
      Dim _bolResult As Boolean

      If p_lstEntities IsNot Nothing AndAlso p_lstEntities.Count > 0 Then
        _type = p_lstEntities.Item(0).GetType

        For _intCont1 As Integer = 0 To p_lstEntities.Count - 1
          _bolResult = True

          For Each _stField As stField In p_lstField
            _propertyInfo = _type.GetProperty(_stField.FieldName)

            Select Case _stField.Operator
              Case Operators.Equal
                If Not (_stField.FieldValue = _propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing)) Then
                  _bolResult = False
                End If
              Case Operators.Different
                If Not (_stField.FieldValue <> _propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing)) Then
                  _bolResult = False
                End If
              Case Operators.HigherOrEqualThan
                If Not (_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing) >= _stField.FieldValue) Then
                  _bolResult = False
                End If
              Case Operators.HigherThan
                If Not (_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing) > _stField.FieldValue) Then
                  _bolResult = False
                End If
              Case Operators.Likes
                If Not (CStr(_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing)).ToLower() Like "*" & CStr(_stField.FieldValue).ToLower & "*") Then
                  _bolResult = False
                End If
              Case Operators.LowerOrEqualThan
                If Not (_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing) <= _stField.FieldValue) Then
                  _bolResult = False
                End If
              Case Operators.LowerThan
                If Not (_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing) < _stField.FieldValue) Then
                  _bolResult = False
                End If
              Case Operators.NotLikes
                If CStr(_propertyInfo.GetValue(p_lstEntities.Item(_intCont1), Nothing)).ToLower() Like "*" & CStr(_stField.FieldValue).ToLower & "*" Then
                  _bolResult = False
                End If
            End Select
          Next

          If _bolResult Then
            _lstResults.Add(p_lstEntities.Item(_intCont1))
          End If
        Next
      End If

      Return _lstResults
    End Function

    ''' <summary>
    ''' Returns a new list without the items whose named property equals p_objValue. It uses the
    ''' same late-bound equality as funGet_SubList, so each item goes to exactly one of the two
    ''' results. The source list is not modified.
    ''' </summary>
    Public Shared Function funDelete_SubList(Of T)(ByVal p_lstEntities As List(Of T), ByVal p_strFieldName As String, ByVal p_objValue As Object) As List(Of T)
      Dim _lstResults As New List(Of T)
      Dim _type As Type

      If p_lstEntities IsNot Nothing AndAlso p_lstEntities.Count > 0 Then
        _type = p_lstEntities.Item(0).GetType
        Dim _propertyInfo As PropertyInfo = _type.GetProperty(p_strFieldName)

        For _intCont As Integer = 0 To p_lstEntities.Count - 1
          If Not p_objValue = _propertyInfo.GetValue(p_lstEntities.Item(_intCont), Nothing) Then
            _lstResults.Add(p_lstEntities.Item(_intCont))
          End If
        Next
      End If

      Return _lstResults
    End Function
#End Region

#Region "Entities' Properties"

    ''' <summary>
    ''' Reads a property by name from the object's runtime type, so it also works on instances
    ''' returned by funGet_DynamicEntity.
    ''' </summary>
    Public Shared Function funGet_Value(Of T)(ByVal p_beEntity As T, ByVal p_strFieldName As String) As Object
      Dim _objResults As Object = Nothing
      Dim _type As Type = p_beEntity.GetType
      Dim _propertyInfo As PropertyInfo = _type.GetProperty(p_strFieldName)
      _objResults = _propertyInfo.GetValue(p_beEntity, Nothing)

      Return _objResults
    End Function

    ''' <summary>
    ''' True only for constructed Nullable(Of X) types; for example, Integer? gives True and Integer
    ''' or String give False.
    ''' </summary>
    Public Shared Function funGet_IsNullableType(ByVal p_myType As Type) As Boolean
      Return p_myType.IsGenericType AndAlso p_myType.GetGenericTypeDefinition() Is GetType(Nullable(Of ))
    End Function

    ''' <summary>
    ''' Sets a property by name and converts the value when the types differ. An exact type match is
    ''' assigned directly. A non-Nothing value for a nullable property is converted to the
    ''' underlying type, so the string "42" becomes 42 for an Integer? property. Enum properties
    ''' receive the value converted to Byte, and all other properties get Convert.ChangeType to the
    ''' property type. Any exception, from conversion or assignment, is swallowed, and the property
    ''' keeps its previous value.
    ''' </summary>
    Public Shared Sub proSet_Value(Of T, U)(ByVal p_beEntity As T, ByVal p_strFieldName As String, ByVal p_objValue As U)
      Dim _type As Type
      Dim _objValue As U = Nothing

      _type = p_beEntity.GetType
      Dim _propertyInfo As PropertyInfo = _type.GetProperty(p_strFieldName)

      Try
        If _propertyInfo.PropertyType Is GetType(U) Then
          _propertyInfo.SetValue(p_beEntity, p_objValue, Nothing)
        Else
          Dim _propertyType As Type
          Dim _underLyingType As Type

          _propertyType = _propertyInfo.PropertyType
          If Not p_objValue Is Nothing AndAlso funGet_IsNullableType(_propertyType) Then
            _underLyingType = Nullable.GetUnderlyingType(_propertyType)
            _propertyInfo.SetValue(p_beEntity, Convert.ChangeType(p_objValue, _underLyingType), Nothing)
          Else
            ' Enum is detected by the base type's name, and the value is converted to Byte rather
            ' than to the enum type itself.
            If _propertyType.BaseType.Name = "Enum" Then
              _propertyInfo.SetValue(p_beEntity, Convert.ChangeType(p_objValue, GetType(Byte)), Nothing)
            Else
              _propertyInfo.SetValue(p_beEntity, Convert.ChangeType(p_objValue, _propertyType), Nothing)
            End If
          End If

        End If
      Catch ex As Exception
      End Try
    End Sub

#End Region

#End Region

#Region "XML"

    ''' <summary>
    ''' Writes one element named after the entity's runtime type, with one child element per
    ''' property whose type lies in a different namespace from the declaring class. Framework-typed
    ''' properties are written, while properties typed with classes from the entity's own namespace
    ''' are skipped. A Nothing value produces an empty element. The XML declaration is omitted
    ''' unless the flag is True.
    ''' </summary>
    Public Shared Function funGet_XMLString(Of T)(ByVal p_beEntity As T, Optional ByVal p_bolXMLDeclaration As Boolean = False) As String
      Dim _strResults As New System.Text.StringBuilder
      Dim _xmlSettings As New XmlWriterSettings()
      _xmlSettings.Indent = True
      _xmlSettings.NewLineOnAttributes = True
      _xmlSettings.OmitXmlDeclaration = Not p_bolXMLDeclaration
      Dim _lstPropertyInfo As Reflection.PropertyInfo()
      Dim _type As Type = p_beEntity.GetType

      Using _xmlTextWriter As XmlWriter = XmlWriter.Create(_strResults, _xmlSettings)
        _xmlTextWriter.WriteStartElement(_type.Name)
        _lstPropertyInfo = _type.GetProperties
        For Each _propertyInfo As PropertyInfo In _lstPropertyInfo
          ' This namespace filter is the same one funGet_EntityXML applies when reading, so the
          ' properties written here are the ones it can read back.
          If _propertyInfo.DeclaringType.Namespace <> _propertyInfo.PropertyType.Namespace Then
            _xmlTextWriter.WriteStartElement(_propertyInfo.Name)
            If Not _propertyInfo.GetValue(p_beEntity, Nothing) Is Nothing Then
              _xmlTextWriter.WriteValue(_propertyInfo.GetValue(p_beEntity, Nothing))
            End If
            _xmlTextWriter.WriteEndElement()
          End If
        Next
        _xmlTextWriter.WriteEndElement()
      End Using

      Return _strResults.ToString
    End Function

    ''' <summary>
    ''' Wraps the items in a root element named p_strRootName, one child element per item. A Nothing
    ''' list returns an empty string, and an empty list returns just the root element.
    ''' </summary>
    Public Shared Function funGet_XMLString(Of T)(ByVal p_lstData As List(Of T), ByVal p_strRootName As String, Optional ByVal p_bolXMLDeclaration As Boolean = False) As String
      Dim _strResults As New System.Text.StringBuilder
      Dim _xmlSettings As New XmlWriterSettings()
      _xmlSettings.Indent = True
      _xmlSettings.NewLineOnAttributes = True
      _xmlSettings.OmitXmlDeclaration = Not p_bolXMLDeclaration
      Dim _lstPropertyInfo As Reflection.PropertyInfo()
      Dim _type As Type

      If Not p_lstData Is Nothing Then
        Using _xmlTextWriter As XmlWriter = XmlWriter.Create(_strResults, _xmlSettings)
          _xmlTextWriter.WriteStartElement(p_strRootName)

          If p_lstData.Count > 0 Then
            ' The type and property set come from the first item and are reused for every item.
            _type = p_lstData.Item(0).GetType

            For Each _Data As T In p_lstData
              ' Elements for generic types are named "Generic", since a generic type's Name does
              ' not fit an XML element name.
              If _type.IsGenericType Then
                _xmlTextWriter.WriteStartElement("Generic")
              Else
                _xmlTextWriter.WriteStartElement(_type.Name)
              End If

              _lstPropertyInfo = _type.GetProperties
              For Each _propertyInfo As PropertyInfo In _lstPropertyInfo
                If _propertyInfo.DeclaringType.Namespace <> _propertyInfo.PropertyType.Namespace Then
                  _xmlTextWriter.WriteStartElement(_propertyInfo.Name)
                  If Not _propertyInfo.GetValue(_Data, Nothing) Is Nothing Then
                    _xmlTextWriter.WriteValue(_propertyInfo.GetValue(_Data, Nothing))
                  End If
                  _xmlTextWriter.WriteEndElement()
                End If
              Next
              _xmlTextWriter.WriteEndElement()
            Next
          End If

          _xmlTextWriter.WriteEndElement()
        End Using
      End If

      Return _strResults.ToString
    End Function

    ''' <summary>
    ''' Builds one T per XML node through T's parameterless constructor and fills the properties
    ''' whose child element of the same name has non-blank text. Text is trimmed and converted by
    ''' proSet_Value, so a conversion failure silently leaves that property at its default. Missing
    ''' or blank children also leave the default value in place.
    ''' </summary>
    Public Shared Function funGet_EntityXML(Of T)(ByVal p_lstNodes As XmlNodeList) As List(Of T)
      Dim _lstResults As New List(Of T)
      Dim _Type As Type

      For Each _xmlNode As XmlNode In p_lstNodes
        Dim _Result As T = CType(Activator.CreateInstance(GetType(T)), T)
        _Type = GetType(T)

        For Each _propertyInfo As PropertyInfo In _Type.GetProperties
          If _propertyInfo.DeclaringType.Namespace <> _propertyInfo.PropertyType.Namespace Then
            ' The node indexer returns the first child element with that name, or Nothing when
            ' there is none, which is why it is checked before InnerText is read.
            If Not (_xmlNode(_propertyInfo.Name) Is Nothing) AndAlso Not (_xmlNode(_propertyInfo.Name).InnerText Is Nothing) AndAlso (_xmlNode(_propertyInfo.Name).InnerText.Trim.Length > 0) Then
              Common.proSet_Value(Of T, String)(_Result, _propertyInfo.Name, _xmlNode(_propertyInfo.Name).InnerText.Trim)
            End If
          End If
        Next

        _lstResults.Add(_Result)
      Next

      Return _lstResults
    End Function

#End Region

#Region "Manage files"

    ''' <summary>
    ''' Creates or overwrites the file and writes the text with StreamWriter's default UTF-8
    ''' encoding. It returns True after a successful write, and any failure propagates to the caller
    ''' after the writer is disposed.
    ''' </summary>
    Public Shared Function funSave_TextFile(ByVal p_strData As String, ByVal p_strFileName As String) As Boolean
      Dim _bolResults As Boolean = False
      Dim _streamWriter As StreamWriter = Nothing

      Try
        _streamWriter = New StreamWriter(p_strFileName)
        _streamWriter.Write(p_strData)
        _streamWriter.Close()
        _bolResults = True
      Catch ex As Exception
        Throw ex
      Finally
        If Not _streamWriter Is Nothing Then
          _streamWriter.Dispose()
        End If
      End Try

      Return _bolResults
    End Function

    ''' <summary>
    ''' Reads the whole file as UTF-8 text through File.OpenText; errors propagate after the reader
    ''' is disposed.
    ''' </summary>
    Public Shared Function funGet_TextFile(ByVal p_strFileName As String) As String
      Dim _strResults As String = ""
      Dim _streamReader As StreamReader = Nothing

      Try
        _streamReader = File.OpenText(p_strFileName)
        _strResults = _streamReader.ReadToEnd()
      Catch ex As Exception
        Throw ex
      Finally
        If Not _streamReader Is Nothing Then
          _streamReader.Dispose()
        End If
      End Try

      Return _strResults
    End Function

    ''' <summary>
    ''' Copies a stream into a byte array sized from its Length. The stream must therefore support
    ''' Length, and lengths above Int32.MaxValue throw an OverflowException from Convert.ToInt32. A
    ''' zero-length stream gives _byte(-1), which is an empty array. The stream is closed here, so
    ''' the caller must not use it afterwards.
    ''' </summary>
    Public Shared Function funGet_StreamToByte(ByVal stream As System.IO.Stream) As Byte()
      Dim _intLeng As Integer = Convert.ToInt32(stream.Length)
      Dim _byte(_intLeng - 1) As Byte
      stream.Read(_byte, 0, _intLeng)
      stream.Close()
      Return _byte
    End Function

#End Region

  End Class
End Namespace
