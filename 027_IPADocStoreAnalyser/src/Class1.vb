' Loads every document of an account through the API object given to the constructor into a
' bindable observable collection, and flags each entry as trash when its status is above 7999999.
' Four filter functions each take a plain list of entries and return a new observable collection
' holding only the matches: status starting with 8, status starting with 9, status containing some
' text, or file name containing some text. The filters read only their argument, never the stored
' collection.
Imports System.Collections.ObjectModel
Imports ipa_api.sellenex.ipadbconnect
Imports pelvozo.logging

Public Class Documents_ViewModel
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
    End Sub

    Private _listOfDocuments As Object = New ObservableCollection(Of docdetails)

    ''' <summary>
    ''' List of the Documents in the account. Used as data source.
    ''' </summary>
    Public Property ListOfDocuments As ObservableCollection(Of docdetails)
        Get
            Return Me._listOfDocuments
        End Get
        Set(ByVal value As ObservableCollection(Of docdetails))
            Me._listOfDocuments = value
            NotifyPropertyChanged("")
        End Set
    End Property

    Public Sub New(ipa As ipa_api.sellenex.ipadbconnect.IPA_API, searchString As String)
        ' If the call fails, nothing is added and the list stays empty.
        Dim res As OperationalResult(Of String) = ipa.GetAllDocsInAccount()
        If (res.Success) Then
            For Each r In res.ResultObjectList
                Dim dd As New docdetails
                dd.docID = r.ID
                dd.docname = r.originalname
                dd.createdate = r.CreateDate
                dd.status = r.Status
                ' For example, status 8000000 gives trash True and 7999999 gives False.
                If dd.status > 7999999 Then
                    dd.trash = True
                Else
                    dd.trash = False
                End If
                Me.ListOfDocuments.Add(dd)
            Next
        End If
    End Sub


    Public Function DeletedDocs(orglist As List(Of docdetails)) As ObservableCollection(Of docdetails)
        ' The match is on the decimal text of the status, so 812 and 80000000 both match. FindAll
        ' builds a new list, so the caller's list is left unchanged.
        orglist = orglist.FindAll(Function(z) z.status.ToString.StartsWith("8"))

        Dim newdocstatuslist As New ObservableCollection(Of docdetails)
        For Each dd In orglist
            newdocstatuslist.Add(dd)
        Next
        Return newdocstatuslist
    End Function

    Public Function EndOfLiveDocs(orglist As List(Of docdetails)) As ObservableCollection(Of docdetails)
        orglist = orglist.FindAll(Function(z) z.status.ToString.StartsWith("9"))

        Dim newdocstatuslist As New ObservableCollection(Of docdetails)
        For Each dd In orglist
            newdocstatuslist.Add(dd)
        Next
        Return newdocstatuslist
    End Function

    Public Function SpecificStatusDocs(orglist As List(Of docdetails), status As String) As ObservableCollection(Of docdetails)
        ' This is a substring match, so status "5" matches 5, 150 and 5000.
        orglist = orglist.FindAll(Function(z) z.status.ToString.Contains(status))

        Dim newdocstatuslist As New ObservableCollection(Of docdetails)
        For Each dd In orglist
            newdocstatuslist.Add(dd)
        Next
        Return newdocstatuslist
    End Function

    Public Function SpecificFilename(orglist As List(Of docdetails), filename As String) As ObservableCollection(Of docdetails)
        ' The match is case-sensitive and ordinal, and any part of the name can match.
        orglist = orglist.FindAll(Function(z) z.docname.Contains(filename))

        Dim newdocstatuslist As New ObservableCollection(Of docdetails)
        For Each dd In orglist
            newdocstatuslist.Add(dd)
        Next
        Return newdocstatuslist
    End Function
End Class


''' <summary>
''' Holds one row of document data. The constructor fills every field except roomID and boxID.
''' </summary>
Public Class docdetails
    Public Property trash As Boolean
    Public Property docID As Integer
    Public Property docname As String
    Public Property status As Integer
    Public Property roomID As Integer
    Public Property boxID As Integer
    Public Property createdate As DateTime
End Class
