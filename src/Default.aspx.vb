Imports System.Web.UI.WebControls

Partial Public Class _Default
    Inherits System.Web.UI.Page

#Region "SelectedIndexChanged"

    'The DropDownList_SelectedIndexChanged event handler sets the detail view
    'to display the selected product. The detail view automatically 
    'retrieves the record for that product because the DetailsView1 control 
    'is bound to the SqlDataSource1 control.
#End Region

    Protected Sub _
        DropDownList1_SelectedIndexChanged(ByVal sender As Object, _
        ByVal e As System.EventArgs) _
        Handles DropDownList1.SelectedIndexChanged

        ' The list and the details view share positions, so this only works while the list items
        ' are in the same order as the records the details view pages through.
        DetailsView1.PageIndex = DropDownList1.SelectedIndex
    End Sub

#Region "Refresh DropDownList"

    'When and enter or delete command is
    'used it refreshes the dropdownlist so it stays current with the database
    'Exception handling/Validation for delete and inserting
#End Region

    Private Sub DetailsView1_ItemDeleted(ByVal sender As Object, _
            ByVal e As System.Web.UI.WebControls.DetailsViewDeletedEventArgs) _
        Handles DetailsView1.ItemDeleted
        ' Rebinding makes the list pick up the removed record, keeping its positions in step with
        ' the details view pages.
        DropDownList1.DataBind()
    End Sub

    Private Sub DetailsView1_ItemInserted(ByVal sender As Object, _
            ByVal e As System.Web.UI.WebControls.DetailsViewInsertedEventArgs) _
        Handles DetailsView1.ItemInserted
        DropDownList1.DataBind()
        ' The data source may ignore the flag that SqlDataSource1_Inserted sets; this keeps the error page away.
        e.ExceptionHandled = e.Exception IsNot Nothing
    End Sub

    Private Sub DetailsView1_ItemUpdated(ByVal sender As Object, _
         ByVal e As System.Web.UI.WebControls.DetailsViewUpdatedEventArgs) _
        Handles DetailsView1.ItemUpdated
        DropDownList1.DataBind()
    End Sub

    Private Sub Page_Load(ByVal sender As Object, _
            ByVal e As System.EventArgs) _
        Handles MyBase.Load

    End Sub


    Private Sub DetailsView1_ItemUpdating(ByVal sender As Object, _
    ByVal e As System.Web.UI.WebControls.DetailsViewUpdateEventArgs) _
    Handles DetailsView1.ItemUpdating
        errorCheck(e)
    End Sub


    ''' <summary>
    ''' e is late-bound, so whatever is passed must expose NewValues and Cancel at run time; here it
    ''' is the update event arguments.
    ''' </summary>
    Sub errorCheck(ByVal e As Object)
        If e.NewValues("BedType") = "" Then
            errorMessageLabel.Text = "You must enter a bed type"
            errorMessageLabel.Visible = True
            ' Cancelling here stops the data source from running the update at all.
            e.Cancel = True
        End If
        If e.NewValues("BedCode") = "" Then
            errorMessageLabel.Text = "You must enter a bed code"
            errorMessageLabel.Visible = True
            e.Cancel = True
        End If
        If e.NewValues("WeekendRate") = "" Then
            errorMessageLabel.Text = "You must enter a weekend rate"
            errorMessageLabel.Visible = True
            e.Cancel = True
        End If
        If e.NewValues("BedCode") = "" Then
            errorMessageLabel.Text = "You must enter a bed code"
            e.Cancel = True
        End If
    End Sub

    Private Sub DetailsView1_PageIndexChanged(ByVal sender As Object, _
            ByVal e As System.EventArgs) _
        Handles DetailsView1.PageIndexChanged
        ' Mirrors the list handler, so paging inside the details view keeps the drop-down on the
        ' same record.
        DropDownList1.SelectedIndex = DetailsView1.PageIndex
    End Sub

#Region "Display Error Message"
    'Displays an error if something goes wrong during the 
    '"Deleting,Inserting or Updating" command.
    Private Sub SqlDataSource1_Deleted(ByVal sender As Object, _
            ByVal e As System.Web.UI.WebControls.SqlDataSourceStatusEventArgs) _
        Handles SqlDataSource1.Deleted
        ' Hiding the label on success clears a message left over from an earlier failed attempt.
        If e.Exception Is Nothing Then
            ' Display no error message.
            errorMessageLabel.Visible = False
        Else
            ' Display the error message.
            errorMessageLabel.Text = _
                "The following error occured: " + e.Exception.Message
            errorMessageLabel.Visible = True
            ' Marking the exception handled keeps it from escaping the page, so the label shows
            ' instead of an error page.
            e.ExceptionHandled = True
        End If
    End Sub

    Private Sub SqlDataSource1_Inserted(ByVal sender As Object, _
            ByVal e As System.Web.UI.WebControls.SqlDataSourceStatusEventArgs) _
        Handles SqlDataSource1.Inserted
        If e.Exception Is Nothing Then
            ' Display no error message.
            errorMessageLabel.Visible = False
        Else
            ' Display the error message.
            errorMessageLabel.Text = _
                "The following error occured: " + e.Exception.Message
            errorMessageLabel.Visible = True
            e.ExceptionHandled = True
        End If
    End Sub

    Private Sub SqlDataSource1_Updated(ByVal sender As Object, _
            ByVal e As System.Web.UI.WebControls.SqlDataSourceStatusEventArgs) _
        Handles SqlDataSource1.Updated
        If e.Exception Is Nothing Then
            ' Display no error message.
            errorMessageLabel.Visible = False
        Else
            ' Display the error message.
            errorMessageLabel.Text = _
                "The following error occured: " + e.Exception.Message
            errorMessageLabel.Visible = True
            e.ExceptionHandled = True
        End If
    End Sub

#End Region

End Class
