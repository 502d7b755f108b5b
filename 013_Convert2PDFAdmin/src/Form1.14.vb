' Part of Form1 that keeps the entries of ddlMetaFileTextVariables in step with the chbSwissQr
' check box, and shows version information boxes. Ticking the box makes UpdateSwissQrItems append
' a fixed run of decoded text entries, and clearing it removes a fixed run of decoded entries.
' btn_DE and btn_EN each build one informational message from decoded text fragments and the nine
' strings passed in. They differ only in which text ids they decode. All wording shown to the user
' comes from EmbeddedTextLoader.DecodeText, so no literal text appears here.
Imports System.Drawing.Printing
Imports System.Security.AccessControl
Imports iniFileClass
Imports Convert2PDF_Admin.imgformate
Imports System.Drawing.Imaging
Imports GdPicture14
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports zalratecrive

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every CheckedChanged, in both directions, and branches on Checked as it stands after
    ''' the change. Add does not look for entries that are already there. If an entry is already in
    ''' the list when the box is ticked, the list ends up with two equal copies.
    ''' </summary>
    Private Sub UpdateSwissQrItems(c As Object, e As EventArgs) Handles chbSwissQr.CheckedChanged
        Try
            ' Entries are appended to the end of the list in the order written, after whatever it
            ' already holds. There are 33 of them, so a list of 5 entries grows to 38 after one
            ' tick.
            If chbSwissQr.Checked Then
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 59814))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60050))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 58994))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 61679))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 58091))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 58317))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 58026))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 62599))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60095))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 62560))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60948))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 62492))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 62125))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 59626))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 61818))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 58811))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 61003))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 58063))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 63376))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 59907))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 62851))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 58646))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60832))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 63445))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 62342))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 59378))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 58887))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60795))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 59417))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60134))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 59693))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 62096))
                ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60484))
            Else
                ' Each call decodes its id afresh and removes the entry whose string value equals
                ' the result. Matching is by string equality, not by object identity, so entries
                ' added earlier still match. Only the first equal entry is removed per call, so an
                ' entry present twice loses one copy per untick.
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 59814))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 60050))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 58994))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 61679))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 58091))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 58317))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 58026))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 62599))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 60095))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 62560))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 60948))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 62492))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 62125))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 59626))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 61818))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 58811))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 61003))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 58063))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 63376))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 59907))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 62851))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 58646))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 60832))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 63445))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 62342))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 59378))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 58887))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 60795))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 59417))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 58115))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 57922))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 63380))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 60484))
            End If
        Catch ex As Exception
            ' Any exception stops the remaining Add or Remove calls, but the calls already made
            ' stay in effect, so the list can be left partly updated. The message is shown to the
            ' user and the exception is not rethrown, so the check box keeps its new state.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only when called directly. The text is built as fragment
    ''' 57447, then rType, then fragment 61540. Next come aVersion1 to aVersion4 joined by the 59945
    ''' fragment, then fragment 59799, then iVersion1 to iVersion4 joined by the same separator. For
    ''' example, aVersion parts "1", "2", "3", "4" give 1, sep, 2, sep, 3, sep, 4. The &amp;
    ''' operator treats a Nothing argument as an empty string.
    ''' </summary>
    Public Sub btn_DE(rType As String, aVersion1 As String, aVersion2 As String, aVersion3 As String, aVersion4 As String, iVersion1 As String, iVersion2 As String, iVersion3 As String, iVersion4 As String)
        ' Uses the Show overload that takes a help file path and keyword, so the box carries a
        ' Help button tied to the path decoded from 60276, with an empty keyword. CType(0,
        ' MessageBoxOptions) passes no options. The box has an OK button, an information icon and
        ' the caption decoded from 59163.
        MessageBox.Show(EmbeddedTextLoader.DecodeText("", 57447) & rType & EmbeddedTextLoader.DecodeText("", 61540) & aVersion1 & EmbeddedTextLoader.DecodeText("", 59945) & aVersion2 & EmbeddedTextLoader.DecodeText("", 59945) & aVersion3 & EmbeddedTextLoader.DecodeText("", 59945) & aVersion4 & EmbeddedTextLoader.DecodeText("", 59799) & iVersion1 & EmbeddedTextLoader.DecodeText("", 59945) & iVersion2 & EmbeddedTextLoader.DecodeText("", 59945) & iVersion3 & EmbeddedTextLoader.DecodeText("", 59945) & iVersion4, EmbeddedTextLoader.DecodeText("", 59163), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions), EmbeddedTextLoader.DecodeText("", 60276), "")
    End Sub

    ''' <summary>
    ''' Same layout and parameter roles as btn_DE, but with its own ids. 57360 opens the text and
    ''' 58573 comes before the aVersion parts. 57498 separates the version parts, 63651 comes before
    ''' the iVersion parts, 60624 is the caption and 60722 is the help file path.
    ''' </summary>
    Public Sub btn_EN(rType As String, aVersion1 As String, aVersion2 As String, aVersion3 As String, aVersion4 As String, iVersion1 As String, iVersion2 As String, iVersion3 As String, iVersion4 As String)
        ' The parameters are concatenated in signature order, so passing the four parts of a
        ' version in a different order changes the displayed text.
        MessageBox.Show(EmbeddedTextLoader.DecodeText("", 57360) & rType & EmbeddedTextLoader.DecodeText("", 58573) & aVersion1 & EmbeddedTextLoader.DecodeText("", 57498) & aVersion2 & EmbeddedTextLoader.DecodeText("", 57498) & aVersion3 & EmbeddedTextLoader.DecodeText("", 57498) & aVersion4 & EmbeddedTextLoader.DecodeText("", 63651) & iVersion1 & EmbeddedTextLoader.DecodeText("", 57498) & iVersion2 & EmbeddedTextLoader.DecodeText("", 57498) & iVersion3 & EmbeddedTextLoader.DecodeText("", 57498) & iVersion4, EmbeddedTextLoader.DecodeText("", 60624), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions), EmbeddedTextLoader.DecodeText("", 60722), "")
    End Sub

End Class
