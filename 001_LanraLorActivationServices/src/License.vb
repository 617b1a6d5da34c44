Imports System.IO
Imports System.Xml
Imports System.Configuration

Namespace Global.License

    ''' <summary>
    ''' The product's licence: an evaluation that runs for EvaluationDays from the install date,
    ''' which the first licence check records once in License.xml in the application data folder.
    ''' No serial number or activation key is taken as valid, so the licence stays an evaluation.
    ''' </summary>
    Public Class License
        Public Const EvaluationDays As Integer = 30

        Private Shared ReadOnly FileLock As New Object
        Private _InstallDate As Date
        Private _SerialNumber As String = ""
        Private _ActivationKey As String = ""
        Private _User As String = ""

        Public Sub New()
            SyncLock FileLock
                If File.Exists(LicenseFile) Then
                    Dim doc As New XmlDocument
                    doc.XmlResolver = Nothing
                    doc.Load(LicenseFile)
                    With doc.DocumentElement
                        _InstallDate = Date.ParseExact(.GetAttribute("InstallDate"), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
                        _SerialNumber = .GetAttribute("SerialNumber")
                        _ActivationKey = .GetAttribute("ActivationKey")
                        _User = .GetAttribute("User")
                    End With
                Else
                    _InstallDate = Date.Today
                    _User = Environment.UserName
                    Save()
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' License.xml in the ApplicationDataPath setting's folder, else in the all-users
        ''' application data folder.
        ''' </summary>
        Public Shared ReadOnly Property LicenseFile() As String
            Get
                Dim folder As String = ConfigurationManager.AppSettings("ApplicationDataPath")
                If folder Is Nothing Then folder = FileIO.SpecialDirectories.AllUsersApplicationData
                Return Path.Combine(folder, "License.xml")
            End Get
        End Property

        Private Sub Save()
            SyncLock FileLock
                Dim doc As New XmlDocument
                Dim root As XmlElement = doc.CreateElement("License")
                doc.AppendChild(root)
                root.SetAttribute("InstallDate", _InstallDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture))
                root.SetAttribute("SerialNumber", _SerialNumber)
                root.SetAttribute("ActivationKey", _ActivationKey)
                root.SetAttribute("User", _User)
                Directory.CreateDirectory(Path.GetDirectoryName(LicenseFile))
                doc.Save(LicenseFile)
            End SyncLock
        End Sub

        Public ReadOnly Property InstallDate() As Date
            Get
                Return _InstallDate
            End Get
        End Property

        ''' <summary>
        ''' No serial number is valid, so every licence is time limited.
        ''' </summary>
        Public ReadOnly Property LicenseType() As Remote.LicenseTypeEnum
            Get
                Return Remote.LicenseTypeEnum.TimeLimited
            End Get
        End Property

        ''' <summary>
        ''' Days of the evaluation left, 0 once it has run out.
        ''' </summary>
        Public ReadOnly Property LicenseLeft() As Integer
            Get
                Return Math.Max(0, EvaluationDays - CInt((Date.Today - _InstallDate).TotalDays))
            End Get
        End Property

        ''' <summary>
        ''' No activation key is taken as valid.
        ''' </summary>
        Public Function IsActivated() As Boolean
            Return False
        End Function

        Public ReadOnly Property IsLicenseValid() As Boolean
            Get
                Return IsActivated() OrElse LicenseLeft > 0
            End Get
        End Property

        Public Property SerialNumber() As String
            Get
                Return _SerialNumber
            End Get
            Set(ByVal value As String)
                _SerialNumber = value
                Save()
            End Set
        End Property

        Public Property ActivationKey() As String
            Get
                Return _ActivationKey
            End Get
            Set(ByVal value As String)
                _ActivationKey = value
                Save()
            End Set
        End Property

        Public ReadOnly Property User() As String
            Get
                Return _User
            End Get
        End Property

        Public ReadOnly Property Version() As String
            Get
                Return GetType(License).Assembly.GetName().Version.ToString()
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Identifies this machine to the activation service.
    ''' </summary>
    Public Class SystemID
        Public ReadOnly Property ID() As String
            Get
                Using md5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
                    Return New Guid(md5.ComputeHash(Text.Encoding.UTF8.GetBytes(Environment.MachineName))).ToString().ToUpperInvariant()
                End Using
            End Get
        End Property
    End Class

    Public Enum SerialNumberType
        Invalid
        Demo
    End Enum

    Public Class SerialNumberClass
        ''' <summary>
        ''' No serial number is taken as valid.
        ''' </summary>
        Public Shared Function IsSerialNumberValid(ByVal SerialNumber As String) As Boolean
            Return False
        End Function
    End Class

End Namespace
