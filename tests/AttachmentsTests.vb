Imports System.IO
Imports System.Text
Imports LorroZo.GUI.Controls

''' <summary>Manage Attachments: the jobs of frmAttachments and its upload and change dialogs.</summary>
Public Class AttachmentsTests
    Implements IDisposable

    Private ReadOnly _Key As String = NewKey()
    Private ReadOnly _App As String = "AP"

    Public Sub New()
        LogIn()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In Application.OpenForms.Cast(Of Form).ToList
            f.Close()
        Next
        Pump(50)
    End Sub

    Private Function Open(ParamArray docTypes() As String) As frmAttachments
        Dim form As New frmAttachments(TELTANORNetBase.TELTANORClass.UserName, 1, "Central", 25, Parms(_Key, docTypes), _App)
        form.Show()
        Pump()
        Return form
    End Function

    <Fact>
    Public Sub ListsTheRecordsAttachmentsOfTheDocTypesSecurityAllows()
        Upload(_App, "REQ", _Key, "TXT", "requisition", {1})
        Upload(_App, "PO", _Key, "PDF", "order", {2})
        Upload(_App, "CM", _Key, "PDF", "credit memo", {3})
        Upload(_App, "REQ", "other", "PDF", "another record", {4})
        Dim changed As List(Of String) = Nothing
        Dim form = Open("REQ", "PO", "CM", "PV")
        AddHandler form.RecordsChanged, Sub(docTypes) changed = docTypes.ToList

        Assert.Equal({"requisition", "order"}, Cells(Grid(form, "grdMain"), "Description"))
        form.tsbRefresh.PerformClick()
        Assert.Equal({"REQ", "PO"}, changed)
    End Sub

End Class
