Imports System.Runtime.InteropServices
Imports System.Environment

Public Class Glass

#Region "API functions"

    Private Declare Function DwmIsCompositionEnabled Lib "dwmapi.dll" (ByRef pfEnabled As Boolean) As Integer
    Private Declare Function DwmExtendFrameIntoClientArea Lib "dwmapi.dll" (ByVal hwnd As IntPtr, ByRef pMarInset As MARGINS) As Integer

#End Region

#Region "Declarations"

    Private Shared form As System.Windows.Forms.Form
    Private Structure MARGINS           ' okraje, “Aero Glass”
        Public cxLeftWidth As Integer
        Public cxRightWidth As Integer
        Public cyTopHeight As Integer
        Public cyBottomHeight As Integer
    End Structure
    Private Shared extendedFrameMargins As MARGINS
    Private Shared noGlassBackColor As System.Drawing.Color
    Private Shared isGlassCreated As Boolean = False

#End Region

#Region "Public members"

    ''' <summary>
    ''' inicializácia
    ''' </summary>
    ''' <param name="frm">formulár</param>
    ''' <param name="topMargin">(pozrite MSDN MARGINS)</param>
    ''' <param name="rightMargin">(pozrite MSDN MARGINS)</param>
    ''' <param name="bottomMargin">(pozrite MSDN MARGINS)</param>
    ''' <param name="leftMargin">(pozrite MSDN MARGINS)</param>
    ''' <param name="ngBackColor">NoGlass BackColor</param>
    Public Shared Sub Setup(ByVal frm As System.Windows.Forms.Form, _
                            ByVal topMargin As Integer, _
                            ByVal rightMargin As Integer, _
                            ByVal bottomMargin As Integer, _
                            ByVal leftMargin As Integer, _
                            ByVal ngBackColor As System.Drawing.Color)
        ' naplenie strukture
        form = frm
        extendedFrameMargins.cyTopHeight = topMargin
        extendedFrameMargins.cxRightWidth = rightMargin
        extendedFrameMargins.cyBottomHeight = bottomMargin
        extendedFrameMargins.cxLeftWidth = leftMargin
        noGlassBackColor = ngBackColor
        ' dat vsetko na zaciatok
        Reset()
    End Sub

    ''' <summary>
    ''' odstránenie všetkých zmien
    ''' </summary>
    Public Shared Sub Reset()
        form.BackColor = noGlassBackColor
        isGlassCreated = False
    End Sub

    ''' <summary>
    ''' vytvorenie "Aero Glass"
    ''' </summary>
    Public Shared Sub CreateGlass()
        ' Black je transparentná
        form.BackColor = System.Drawing.Color.Black

        DwmExtendFrameIntoClientArea(form.Handle, extendedFrameMargins)
        ' bolo vytvorené
        isGlassCreated = True
    End Sub

    ''' <summary>
    ''' procedúra, ktorá napr. pri eventu Paint kontroluje, či sa zmenilo nastavenie na "Aero" a
    ''' upravuje vzhľad okna
    ''' </summary>
    Public Shared Sub FormPaint()
        If Not isGlassCreated Then
            If Glass.IsGlassEnabled Then Call CreateGlass()
        Else
            If Not Glass.IsGlassEnabled Then Call Reset()
        End If
    End Sub

    ''' <summary>
    ''' vráti náväzok, či je zapnuté "Aero" nastavenie
    ''' Compatible with Windows Vista and later versions
    ''' </summary>
    Public Shared Function IsGlassEnabled() As Boolean
        ' kt. windows??
        If Environment.OSVersion.Version.Major < 6 Then
            Return False
        End If
        ' Pri Vista .. pokus o stiahnutie náväzku...
        Dim pvAttribute As Boolean = False
        Glass.DwmIsCompositionEnabled(pvAttribute)
        Return pvAttribute
    End Function

#End Region

End Class
