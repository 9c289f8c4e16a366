Imports System
Imports System.ComponentModel

Imports Serialization
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Eine Versionsklasse, die eine direkte Kommunikation mit der gewohnten 
''' Versioierungsmethode erlaubt.
''' </summary>
''' <remarks>
''' Diese Klasse dient als Wrapper für System.Version und ersetzt diesw im UI im *.Designer
''' der Controls, um eine Ausgabe in z.B. PropertyGrid zu ermöglichen.
''' </remarks>
<Serializable(), TypeConverter(GetType(ReleaseVersionConverter))>
Public Class ReleaseVersion

#Region "Felder und Routinen"
    ''' <summary>
    ''' Four components. A string with only two or three parts leaves the missing ones at 0.
    ''' </summary>
    Private _Major As Integer
    Private _Minor As Integer
    Private _Build As Integer
    Private _Revision As Integer

#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets the value of the major component of the version number.
    ''' </summary>
    <DefaultValue(0), Description("Gets the value of the major component of the version number.")>
    Public Property Major() As Integer
        Get
            Major = _Major
        End Get
        Set(ByVal value As Integer)
            _Major = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the value of the minor component of the version number.
    ''' </summary>
    <DefaultValue(0), Description("Gets the value of the minor component of the version number.")>
    Public Property Minor() As Integer
        Get
            Minor = _Minor
        End Get
        Set(ByVal value As Integer)
            _Minor = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the value of the build component of the version number.
    ''' </summary>
    <DefaultValue(0), Description("Gets the value of the build component of the version number.")>
    Public Property Build() As Integer
        Get
            Build = _Build
        End Get
        Set(ByVal value As Integer)
            _Build = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the value of the revision component of the version number.
    ''' </summary>
    <DefaultValue(0), Description("Gets the value of the revision component of the version number.")>
    Public Property Revision() As Integer
        Get
            Revision = _Revision
        End Get
        Set(ByVal value As Integer)
            _Revision = value
        End Set
    End Property

#End Region


#Region "Konstruktoren"
    ''' <summary>
    ''' Creates a new version class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates a new version class from a string.
    ''' </summary>
    Public Sub New(ByVal version As String)
        ' Needs two to four numeric parts, otherwise System.Version throws. Example: "1.2" gives
        ' build 0 and revision 0, where System.Version has -1.
        Dim v As New System.Version(version)
        _Major = v.Major
        _Minor = v.Minor
        _Build = Math.Max(v.Build, 0)
        _Revision = Math.Max(v.Revision, 0)
    End Sub

    ''' <summary>
    ''' Returns a new instance and leaves this one unchanged.
    ''' </summary>
    Public Function FromSystemVersion(ByVal v As System.Version) As ReleaseVersion
        Dim relv As New ReleaseVersion
        relv.Major = v.Major
        relv.Minor = v.Minor
        relv.Build = Math.Max(v.Build, 0)
        relv.Revision = Math.Max(v.Revision, 0)
        Return relv
    End Function

    ''' <summary>
    ''' Creates a new version.
    ''' </summary>
    Public Sub New(ByVal major As String, ByVal minor As String, ByVal build As String, ByVal revision As String)

        ' The strings are converted to Integer implicitly; non-numeric text throws
        ' InvalidCastException.
        _Major = major
        _Minor = minor
        _Build = build
        _Revision = revision

    End Sub
#End Region

#Region "Methoden und Funktionen"


    ''' <summary>
    ''' Liefert die Versionsangaben als String Zurück.
    ''' </summary>
    Public Overrides Function ToString() As String

        Return _Major.ToString & "." & _Minor.ToString & "." & _Build.ToString & "." & _Revision.ToString

    End Function

    ''' <summary>
    ''' Liefert die Versionsangaben als System.Version Zurück.
    ''' </summary>
    Public Function ToSystemVersion() As System.Version

        ' Round-trips through the text, so it throws when a component is negative.
        Return New System.Version(Me.ToString)

    End Function

    ''' <summary>
    ''' Liefert TRUE wenn keinerlei Versionsangaben eingetragen wurden.
    ''' </summary>
    ''' <remarks>
    ''' Ist nur verfügbar, da in der 'ToString'-Methode auch die Defaultwerte in die
    ''' Versionen eingetragen werden. Dies ist wiederum wünschenswert um im PropertyGrid 
    ''' die Defaultwerte anzuzeigen.
    ''' </remarks>
    Public Function IsEmpty() As Boolean

        If _Major = 0 And _Minor = 0 And _Build = 0 And _Revision = 0 Then

            Return True

        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' Writes a document holding only a Version element, overwriting filename.
    ''' </summary>
    Public Sub Save(ByVal filename As String)

        Dim xmldoc As New XmlDocument()
        Dim xmlnode As XmlNode
        Dim xmldecl As XmlDeclaration

        xmldecl = xmldoc.CreateXmlDeclaration("1.0", Nothing, Nothing)
        xmlnode = Serializer.XML.Aid.ToNode(Me.ToString, "Version", xmldoc)
        xmldoc.AppendChild(xmldecl)
        xmldoc.AppendChild(xmlnode)

        xmldoc.Save(filename)
    End Sub

    Public Shared Function Load(ByVal filename As String) As ReleaseVersion
        Dim Rtn As New ReleaseVersion
        Try
            Dim xmldoc As New XmlDocument()
            Dim xmlnode As XmlNode

            xmldoc.XmlResolver = Nothing
            xmldoc.Load(filename)

            xmlnode = xmldoc.GetElementsByTagName("Version")(0)
            Rtn = New ReleaseVersion(xmlnode.InnerText)
        Catch ex As Exception

        End Try
        Return Rtn

    End Function

#End Region

End Class

#Region "TypeConverter zur Formatierung der Ausgabe"

''' <summary>
''' Lets a PropertyGrid show and edit a ReleaseVersion as "a.b.c.d" text while still expanding its
''' components.
''' </summary>
Public Class ReleaseVersionConverter
    Inherits ExpandableObjectConverter

    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
        If destinationType Is GetType(String) Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        ' Only conversion to String is handled here; other targets go to the base converter.
        If (destinationType Is GetType(String)) AndAlso (TypeOf (value) Is ReleaseVersion) Then
            Dim rv As ReleaseVersion = DirectCast(value, ReleaseVersion)
            Return rv.ToString
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
        If sourceType Is GetType(String) Then
            Return True
        End If
        Return MyBase.CanConvertFrom(context, sourceType)
    End Function

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal Value As Object) As Object
        If TypeOf (Value) Is String Then
            Try
                ' Parse failures are rethrown as ArgumentException carrying the rejected text.
                Return New ReleaseVersion(CType(Value, String))
            Catch ex As Exception
                Throw New ArgumentException("'" + CStr(Value) + "' kann nicht in Typ ReleaseVersion konvertiert werden")
            End Try
        End If
        Return MyBase.ConvertFrom(context, culture, Value)
    End Function

End Class

#End Region
