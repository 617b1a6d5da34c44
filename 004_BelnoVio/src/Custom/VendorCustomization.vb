Imports System.IO
Imports System.Xml

Namespace Global.LanraLor.Custom

    ''' <summary>
    ''' The vendor's names and image IDs shown by the clients.
    ''' </summary>
    Public Class VendorSettings
        Public VendorName As String
        Public VendorProductName As String
        Public VendorWebSiteURL As String
        Public VendorIPhoneStartupImageID As String
        Public VendorIPhoneBackgroundImageID As String
        Public VendorIPhoneDefaultRoomImageID As String
        Public VendorBrowserWatermarkImageID As String
        Public VendorBrowserBackgroundImageID As String
    End Class

    ''' <summary>
    ''' Reads the vendor settings from VendorSettings.xml in the ApplicationDataPath setting's folder
    ''' (else the all-users application data folder): a VendorSettings element whose attributes carry
    ''' the VendorSettings field names. Settings is Nothing when there is no such file.
    ''' </summary>
    Public Class VendorCustomization

        Public ReadOnly Property Settings() As VendorSettings
            Get
                Dim folder As String = System.Configuration.ConfigurationManager.AppSettings("ApplicationDataPath")
                If folder Is Nothing Then folder = FileIO.SpecialDirectories.AllUsersApplicationData
                Dim file As String = Path.Combine(folder, "VendorSettings.xml")
                If Not System.IO.File.Exists(file) Then Return Nothing

                Dim doc As New XmlDocument
                doc.XmlResolver = Nothing
                doc.Load(file)
                Dim vs As New VendorSettings
                With doc.DocumentElement
                    vs.VendorName = .GetAttribute("VendorName")
                    vs.VendorProductName = .GetAttribute("VendorProductName")
                    vs.VendorWebSiteURL = .GetAttribute("VendorWebSiteURL")
                    vs.VendorIPhoneStartupImageID = .GetAttribute("VendorIPhoneStartupImageID")
                    vs.VendorIPhoneBackgroundImageID = .GetAttribute("VendorIPhoneBackgroundImageID")
                    vs.VendorIPhoneDefaultRoomImageID = .GetAttribute("VendorIPhoneDefaultRoomImageID")
                    vs.VendorBrowserWatermarkImageID = .GetAttribute("VendorBrowserWatermarkImageID")
                    vs.VendorBrowserBackgroundImageID = .GetAttribute("VendorBrowserBackgroundImageID")
                End With
                Return vs
            End Get
        End Property

    End Class

End Namespace
