' Declares user32 clipboard functions and runs a demo form that reads four boxes along one row of
' a loaded image, reporting each as CHECKED, UNCHECKED or Unknown with its density and size
' percentages. A recognition session opens when the form loads, is used by the button handler and
' ends when the form closes. For each box the order is the same: recognize the region, read
' density and size from the session, then classify. The image is freed after the last box.
Namespace OMRDemo
''' <summary>
''' Declares clipboard functions with formats and handles passed as 32-bit integers; nothing in this
''' form calls them.
''' </summary>
Public Class Clipbrd
    Declare Function EmptyClipboard Lib "user32" Alias "EmptyClipboard" () As Int32
    Declare Function GetClipboardData Lib "user32" Alias "GetClipboardData" (ByVal wFormat As Int32) As Int32
    Declare Function SetClipboardData Lib "user32" Alias "SetClipboardData" (ByVal wFormat As Int32, ByVal hMem As Int32) As Int32
    Declare Function OpenClipboard Lib "user32" Alias "OpenClipboard" (ByVal hwnd As Int32) As Int32
    Declare Function CloseClipboard Lib "user32" Alias "CloseClipboard" () As Int32
End Class
End Namespace

Public Class Form1
    ''' <summary>
    ''' Session handle from initialization, passed to every library call; it stays zero until the
    ''' form has loaded.
    ''' </summary>
    Dim OMRSession As Long
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim s As String
        Dim Density As Double, Size As Double
        Dim DIB As Long
        Dim R As Long

        ' The relative path resolves against the process's current directory, which need not be
        ' the executable's folder.
        DIB = OMRDemo.OMRDemo.OMR_LoadImage(OMRSession, ".\omrtest.tif")

        ' A zero handle means no image was loaded, so recognition and freeing run only for a
        ' nonzero handle.
        If DIB <> 0 Then
            ' RECOGNITIONS
            R = OMRDemo.OMRDemo.OMR_Recognize(OMRSession, DIB, 42, 102, 65, 126)
            ' Density and size are read after the recognize call, so they describe the box just
            ' recognized in this session.
            OMRDemo.OMRDemo.OMR_GetMarkDensityPercent(OMRSession, Density)
            OMRDemo.OMRDemo.OMR_GetMarkSizePercent(OMRSession, Size)
            ' A box is checked only when it is recognized and both readings reach their thresholds, and
            ' unchecked only when both fall short; a failed recognition or a mix, such as density 12
            ' with size 30, is Unknown.
            If R <> 0 And Density >= 10 And Size >= 40 Then
                s = s + "#1 " + "CHECKED "
            Else
                If R <> 0 And Density < 10 And Size < 40 Then
                    s = s + "#1 " + "UNCHECKED "
                Else
                    s = s + "#1 " + "Unknown "
                End If
            End If
            ' The raw readings are appended as density/size, e.g. (12/30), whatever the
            ' classification.
            s = s + "(" + CStr(Density) + "/" + CStr(Size) + ")"
            s = s + vbCrLf

            ' The second box is on the same row (top 102, bottom 126) and shifted right by 100
            ' pixels; each box is 23 pixels wide and 24 high.
            R = OMRDemo.OMRDemo.OMR_Recognize(OMRSession, DIB, 142, 102, 165, 126)
            OMRDemo.OMRDemo.OMR_GetMarkDensityPercent(OMRSession, Density)
            OMRDemo.OMRDemo.OMR_GetMarkSizePercent(OMRSession, Size)
            If R <> 0 And Density >= 10 And Size >= 40 Then
                s = s + "#2 " + "CHECKED "
            Else
                If R <> 0 And Density < 10 And Size < 40 Then
                    s = s + "#2 " + "UNCHECKED "
                Else
                    s = s + "#2 " + "Unknown "
                End If
            End If
            s = s + "(" + CStr(Density) + "/" + CStr(Size) + ")"
            s = s + vbCrLf

            ' The third box is 100 pixels further right.
            R = OMRDemo.OMRDemo.OMR_Recognize(OMRSession, DIB, 242, 102, 265, 126)
            OMRDemo.OMRDemo.OMR_GetMarkDensityPercent(OMRSession, Density)
            OMRDemo.OMRDemo.OMR_GetMarkSizePercent(OMRSession, Size)
            If R <> 0 And Density >= 10 And Size >= 40 Then
                s = s + "#3 " + "CHECKED "
            Else
                If R <> 0 And Density < 10 And Size < 40 Then
                    s = s + "#3 " + "UNCHECKED "
                Else
                    s = s + "#3 " + "Unknown "
                End If
            End If
            s = s + "(" + CStr(Density) + "/" + CStr(Size) + ")"
            s = s + vbCrLf

            R = OMRDemo.OMRDemo.OMR_Recognize(OMRSession, DIB, 342, 102, 365, 126)
            OMRDemo.OMRDemo.OMR_GetMarkDensityPercent(OMRSession, Density)
            OMRDemo.OMRDemo.OMR_GetMarkSizePercent(OMRSession, Size)
            ' The fourth box needs density 15 rather than 10, so density 12 with size 45 is
            ' Unknown here but CHECKED for boxes 1 to 3.
            If R <> 0 And Density >= 15 And Size >= 40 Then
                s = s + "#4 " + "CHECKED "
            Else
                If R <> 0 And Density < 15 And Size < 40 Then
                    s = s + "#4 " + "UNCHECKED "
                Else
                    s = s + "#4 " + "Unknown "
                End If

            End If
            s = s + "(" + CStr(Density) + "/" + CStr(Size) + ")"
            ' The last line gets no trailing line break; all four lines are shown at once.
            TextBox1.Text = s
            ' Freed only after all four boxes are read, since each recognize call reuses this
            ' handle.
            OMRDemo.OMRDemo.OMR_FreeImage(OMRSession, DIB)

        Else
            MsgBox("Image not loaded !", MsgBoxStyle.OkOnly)
        End If
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The button handler depends on this session, so it must exist before the first click.
        OMRSession = OMRDemo.OMRDemo.OMR_Init("demo", "demo")
    End Sub

    Private Sub Form1_closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Ends the session opened at load.
        OMRDemo.OMRDemo.OMR_Done(OMRSession)
    End Sub
End Class
