' Stand-in for the AdsJumboWinForm ad SDK, which no registry here serves: a blank banner placeholder that shows no ads.
Public Class BannerAds
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    End Sub
End Class
