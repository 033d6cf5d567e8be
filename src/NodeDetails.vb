''' <summary>
''' Holds four string values that describe a node, with attributes that let a property grid show
''' them grouped under the Node and Code categories. ReadOnly(True) only stops editing in such a
''' grid, and the setters still assign values from code.
''' </summary>
<System.ComponentModel.Browsable(True), _
System.ComponentModel.Description("CodeLib Node")> _
Friend Class NodeDetails

#Region "Private Variable Declarations"
  Private _FullPath As String
  Private _NodeName As String
  ''' <summary>
  ''' Kept as a string, and not parsed or checked as a date here.
  ''' </summary>
  Private _DateAdded As String
  Private _Syntax As String
#End Region

  <System.ComponentModel.ReadOnly(True), _
  System.ComponentModel.Category("Node")> _
  Property FullPath() As String
    Get
      Return _FullPath
    End Get
    Set(ByVal value As String)
      _FullPath = value
    End Set
  End Property

  <System.ComponentModel.ReadOnly(True), _
  System.ComponentModel.Category("Node")> _
  Property NodeName() As String
    Get
      Return _NodeName
    End Get
    Set(ByVal value As String)
      _NodeName = value
    End Set
  End Property

  <System.ComponentModel.ReadOnly(True), _
  System.ComponentModel.Category("Node")> _
  Property DateAdded() As String
    Get
      Return _DateAdded
    End Get
    Set(ByVal value As String)
      _DateAdded = value
    End Set
  End Property

  ''' <summary>
  ''' The only property in the Code category, apart from the three Node properties.
  ''' </summary>
  <System.ComponentModel.ReadOnly(True), _
  System.ComponentModel.Category("Code")> _
  Property Syntax() As String
    Get
      Return _Syntax
    End Get
    Set(ByVal value As String)
      _Syntax = value
    End Set
  End Property
End Class
