''' <summary>
''' Opens web pages for the labels and the donate button on the info window. Each click handler
''' passes a fixed web address to mFunctions.ShellDoc, which hands it to the shell to open with the
''' associated program. Two handlers open the same site page, and the others open a license page, a
''' guide document and a donation page.
''' </summary>
Public Class fInfo

  Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
    mFunctions.ShellDoc("https://www.devsite.example/")
  End Sub

  Private Sub lblWebSite_Click(sender As Object, e As EventArgs) Handles lblWebSite.Click
    mFunctions.ShellDoc("https://www.devsite.example/")
  End Sub

  Private Sub lblLicense_Click(sender As Object, e As EventArgs) Handles lblLicense.Click
    mFunctions.ShellDoc("https://www.devsite.example/develope/filebunker/lic/lic1.html")
  End Sub

  Private Sub lblHowTo_Click(sender As Object, e As EventArgs) Handles lblHowTo.Click
    mFunctions.ShellDoc("https://www.devsite.example/develope/otfe/doc/guide_otfe_6.pdf")
  End Sub

  Private Sub cmdDonate_Click(sender As Object, e As EventArgs) Handles cmdDonate.Click
    mFunctions.ShellDoc("https://www.paypal.com/cgi-bin/webscr?cmd=_donations&business=author%40devsite%2eexample&lc=IT&item_name=Donazione&no_note=0&currency_code=EUR&bn=PP%2dDonationsBF%3abtn_donateCC_LG%2egif%3aNonHostedGuest")
  End Sub

End Class
