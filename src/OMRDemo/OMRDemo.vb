' Declares the recoomr.dll entry points used for mark recognition, passing strings as ANSI and
' handles as 32-bit integers. A session from initialization goes first to every call. Loading an
' image gives a handle that recognition takes and freeing releases, and density and size are read
' back through ByRef doubles after a recognize call.
Imports System
Imports System.Runtime.InteropServices

Namespace OMRDemo
Public Class OMRDemo
    Declare Ansi Function OMR_Init Lib "recoomr.dll" (ByVal Name As String, ByVal Key As String) As Integer
    Declare Ansi Sub OMR_Done Lib "recoomr.dll" (ByVal Session As Integer)
    ''' <summary>
    ''' Left, Top, Right and Bottom give the region in image pixels; the form treats a nonzero
    ''' result as recognized.
    ''' </summary>
    Declare Ansi Function OMR_Recognize Lib "recoomr.dll" (ByVal Session As Integer, _
    ByVal DIBIn As Integer, ByVal Left As Integer, ByVal Top As Integer, ByVal Right As Integer, ByVal Bottom As Integer) As Integer
    Declare Ansi Function OMR_GetMarkDensityPercent Lib "recoomr.dll" (ByVal Session As Integer, _
                            ByRef Value As Double) As Integer

    Declare Ansi Function OMR_GetMarkSizePercent Lib "recoomr.dll" (ByVal Session As Integer, _
                            ByRef Value As Double) As Integer
    Declare Ansi Function OMR_LoadImage Lib "recoomr.dll" (ByVal Session As Integer, _
    ByVal FileName As String) As Integer
    Declare Ansi Sub OMR_FreeImage Lib "recoomr.dll" (ByVal Session As Integer, ByVal DIBHandle As Integer)

    ''' <summary>
    ''' Returns the signature's bounding box and its stroke, preprinted-text and noise counts
    ''' through ByRef integers.
    ''' </summary>
    Declare Ansi Function OMR_RecognizeSignature Lib "recoomr.dll" (ByVal SessionHandle As Integer, _
    ByVal DIBHandle As Integer, ByRef SignatureLeft As Integer, ByRef SignatureTop As Integer, _
    ByRef signatureRight As Integer, ByRef SignatureBottom As Integer, _
    ByRef SignatureStrokeLengthPixel As Integer, ByRef SignatureStrokeAreaPixel As Integer, _
    ByRef SignaturePrePrintedCharactersCount As Integer, ByRef SignaturePrePrintedLinePixel As Integer, _
    ByRef SignatureNoisePixel As Integer) As Integer
End Class
End Namespace
