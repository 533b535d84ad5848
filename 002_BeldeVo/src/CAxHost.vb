'   CAxHost.vb : a derived class from System.Windows.Forms.AxHost


Imports System
Imports System.Drawing
Imports System.Windows.Forms

Public Class CAxHost
    Inherits AxHost


    Public Sub New()
        MyBase.New("{59EE46BA-677D-4D20-BF10-8D8067CB8B33}")

    End Sub

    ''' <summary>
    ''' Wraps AxHost's protected shared GetIPictureDispFromPicture, which only a derived class can
    ''' reach, and casts the result to the stdole picture interface.
    ''' </summary>
    Public Function IPictureDispFromImage(ByVal Image As Image) As stdole.IPictureDisp
        Return CType(AxHost.GetIPictureDispFromPicture(Image), stdole.IPictureDisp)
    End Function


End Class
