' Holds the form's shared state (a flag, a controller item list, an interface object, a print
' document and label-to-number lookup pairs); the constructor builds the designer components, and
' Dispose frees them.
Imports Infragistics.Win.UltraWinTabControl

Partial Public Class ValroRio
    Inherits System.Windows.Forms.Form

#Region "Declarations"
    Private LanraLorActive As Boolean = False
    Private ControllerItems As New ArrayList
    Private CT As New LanraLorInterface
    Private SummaryPD As New System.Drawing.Printing.PrintDocument
    ''' <summary>
    ''' Labels pair by index with the converter table below, so "No Limit" maps to 10000; both
    ''' arrays must keep matching length and order.
    ''' </summary>
    Private MaxBitRateLookupTable() As String = {"28K", "32K", "56K", "64K", "128K", "256K", "320K", "No Limit"}
    Private MaxBitRateConverterTable() As Integer = {28, 32, 56, 64, 128, 256, 320, 10000}
    ''' <summary>
    ''' Here "No Limit" is first and maps to 0; index 2 gives "32K" and 32.
    ''' </summary>
    Private MinBitRateLookupTable() As String = {"No Limit", "28K", "32K", "56K", "64K", "128K", "256K", "320K"}
    Private MinBitRateConverterTable() As Integer = {0, 28, 32, 56, 64, 128, 256, 320}
    Private MinListenerCountLookupTable() As String = {"No Limit", "5", "10", "20", "50", "100"}
    Private MinListenerCountConverterTable() As Integer = {0, 5, 10, 20, 50, 100}
#End Region

    'Required by the Windows Form Designer

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally, so the base form is disposed even if component disposal throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
