' A dialog that shows every table name from an LGTableCollection as a ticked item in a checked
' list box, lets the user tick or untick items one by one or all at once, and ends with Go or
' Cancel. The caller sets Tables before showing it, then reads ReturnCode and, after Go,
' SelectedTables. Cancel leaves SelectedTables as it was, which is Nothing on a form that never
' had Go pressed.
Option Strict On
Option Explicit On

Imports LGInterfaces
Public Class TableSelector

#Region "Variables"

    Private m_Tables As LGTableCollection
    ''' <summary>
    ''' Stays at the enum's default of 0, which matches neither Go nor Cancel, if the form closes
    ''' without either button being pressed.
    ''' </summary>
    Private m_ReturnCode As ReturnCodes
    ''' <summary>
    ''' A new table is built on each Create Layers click, so any earlier result is replaced rather
    ''' than added to.
    ''' </summary>
    Private m_SelectedTables As DataTable

#End Region

#Region "Enums"

    Public Enum ReturnCodes
        Go = 1
        Cancel = 2
    End Enum

#End Region

#Region "Properties"

    Public ReadOnly Property SelectedTables() As DataTable
        Get
            Return m_SelectedTables
        End Get
    End Property

    Public ReadOnly Property ReturnCode() As ReturnCodes
        Get
            Return m_ReturnCode
        End Get
    End Property

    Public Property Tables() As LGTableCollection
        Get
            Return m_Tables
        End Get
        Set(ByVal value As LGTableCollection)
            m_Tables = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Sub New()

        Me.InitializeComponent()

    End Sub

#End Region

#Region "Form"

    Private Sub TableSelector_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim t As LGTable

        ' Tables must be set before the form loads, or this loop fails. Every table starts ticked.
        For Each t In m_Tables

            cblTables.Items.Add(t.TableName, True)

        Next

    End Sub

#End Region

#Region "UnSelectAll Button"

    Private Sub btnUnSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnSelectAll.Click

        Dim i As Integer

        ' Counts from 1 and subtracts one for the zero-based index. An empty list has a Count of
        ' 0, so the body never runs.
        For i = 1 To cblTables.Items.Count

            cblTables.SetItemCheckState(i - 1, CheckState.Unchecked)

        Next

    End Sub

#End Region

#Region "SelectAll Button"

    Private Sub btnSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectAll.Click

        Dim i As Integer

        For i = 1 To cblTables.Items.Count

            cblTables.SetItemCheckState(i - 1, CheckState.Checked)

        Next

    End Sub

#End Region

#Region "Cancel Button"

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        m_ReturnCode = ReturnCodes.Cancel
        ' Setting DialogResult on a modally shown form closes it.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

#End Region

#Region "CreateLayers Button"

    Private Sub btnCreateLayers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateLayers.Click

        Dim i As Integer
        Dim r As DataRow

        m_ReturnCode = ReturnCodes.Go
        m_SelectedTables = New DataTable
        ' A column added by name alone takes the String type.
        m_SelectedTables.Columns.Add("TABLE_NAME")

        ' Rows follow the list's sorted order, not the order of Tables.
        For i = 1 To cblTables.Items.Count

            If cblTables.GetItemCheckState(i - 1) = CheckState.Checked Then

                r = m_SelectedTables.NewRow
                ' Each item is a table name added at load. With nothing ticked, the table still
                ' has its column but holds no rows.
                r.Item("TABLE_NAME") = cblTables.Items(i - 1)
                m_SelectedTables.Rows.Add(r)

            End If

        Next

        ' Ending the dialog through DialogResult leaves the form and its results in place for the
        ' caller to read, and gives the owner back its input.
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

#End Region

End Class
