Imports System.Configuration
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing.Imaging

Partial Public Class GetImage2
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Page Members "

    ''' <summary>
    ''' Defaults for the remote library endpoint. Page_Load replaces them from appSettings before
    ''' the remote URL is built.
    ''' </summary>
    Private httpChannel As Integer = 7007 ' change for production
    Private machineName As String = "localhost"

#End Region

#Region " Web Form Designer Generated Code "

#End Region

#Region " Page Events "

    ''' <summary>
    ''' Forwards an image request to the remote media library and writes the returned bytes as JPEG.
    ''' Nothing is written when ID is absent or the remote call fails.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Try
            ' Clearing first means only the image bytes written below reach the client.
            Response.Clear()

            If Not System.Configuration.ConfigurationManager.AppSettings("httpChannel") Is Nothing Then
                httpChannel = CType(ConfigurationManager.AppSettings("httpChannel"), Integer)
            End If
            If Not System.Configuration.ConfigurationManager.AppSettings("machineName") Is Nothing Then
                machineName = CType(ConfigurationManager.AppSettings("machineName"), String)
            End If
            machineName = ConvertMachineName(machineName)

            ' These defaults apply when a query value is absent: Transform 1, 150 by 150, and zero
            ' for the rest. They are passed to GetImage2 unchanged.
            Dim transform As Integer = 1


            Dim width As Integer = 150
            Dim height As Integer = 150
            Dim reflection As Integer = 0
            Dim backColor As Integer = 0
            Dim minWidth As Integer = 0
            Dim minHeight As Integer = 0




            Dim sourceID As String = Request.QueryString("ID")

            ' Without an ID nothing is written, and the response ends empty with the default
            ' status.
            If Not sourceID Is Nothing Then
                If Not Request.QueryString("Transform") Is Nothing Then
                    transform = CType(Request.QueryString("Transform"), Integer)
                End If

                If Not Request.QueryString("Width") Is Nothing Then
                    width = CType(Request.QueryString("Width"), Integer)
                End If

                If Not Request.QueryString("Height") Is Nothing Then
                    height = CType(Request.QueryString("Height"), Integer)
                End If

                If Not Request.QueryString("Reflection") Is Nothing Then
                    reflection = CType(Request.QueryString("Reflection"), Integer)
                End If

                If Not Request.QueryString("BackColor") Is Nothing Then
                    backColor = CType(Request.QueryString("BackColor"), Integer)
                End If

                If Not Request.QueryString("MinWidth") Is Nothing Then
                    minWidth = CType(Request.QueryString("MinWidth"), Integer)
                End If

                If Not Request.QueryString("MinHeight") Is Nothing Then
                    minHeight = CType(Request.QueryString("MinHeight"), Integer)
                End If

                Dim bytes() As Byte = Nothing

                ' This inner Try separates remote failures, which are traced and return 502, from
                ' input and settings errors, which go to the outer Catch and return 500.
                Try

                    Dim iMediaLibrary As Remote.iMediaLibrary = CType(Activator.GetObject(GetType(Remote.iMediaLibrary), "http://" & machineName & ":" + CType(httpChannel, String) & "/RemoteMediaLibraryObject.soap"), Remote.iMediaLibrary)
                    bytes = iMediaLibrary.GetImage2(sourceID, transform, width, height, reflection, backColor, minWidth, minHeight)

                Catch ex As Exception
                    System.Diagnostics.Trace.TraceError(ex.ToString())
                    Response.StatusCode = 502
                End Try


                ' If the remote call failed, bytes stays Nothing, so the 502 goes out with no
                ' body.
                If Not bytes Is Nothing Then
                    Response.ContentType = "image/jpeg"
                    Response.BufferOutput = True
                    Response.BinaryWrite(bytes)

                    Response.Flush()
                End If
            End If


        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())
            Response.StatusCode = 500
        End Try


    End Sub

    Private Function ConvertMachineName(ByVal name As String) As String
        ' Case-insensitive match, so "LocalHost" also resolves to this computer's name.
        If String.Compare(name, "localhost", True) = 0 Then
            Return My.Computer.Name
        Else
            Return name
        End If
    End Function


#End Region

End Class
