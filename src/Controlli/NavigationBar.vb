Namespace Controlli

    ''' <summary>
    ''' Bottom bar of the property dialogs: First/Prev/Next/Last page through the elements by
    ''' calling PerformScroll; OK, Apply and Help raise their events; Cancel closes the form.
    ''' </summary>
    Public Class NavigationBar
        Inherits UserControl

        ''' <summary>
        ''' Prev is a second name for Previous with the same value, so code that passes either one
        ''' asks for the same step back.
        ''' </summary>
        Public Enum PerformScrollType
            First
            Previous
            [Next]
            Last
            Prev = Previous
        End Enum

        Public Event ButtonOkClick As EventHandler
        Public Event ButtonApplyClick As EventHandler
        Public Event ButtonHelpClick As EventHandler

        ''' <summary>
        ''' The buttons call it with ?.Invoke, so when no action is set the paging buttons do
        ''' nothing.
        ''' </summary>
        Public Property PerformScroll As Action(Of PerformScrollType)

        Private ReadOnly pnlNav As New FlowLayoutPanel With {.Dock = DockStyle.Left, .AutoSize = True, .WrapContents = False}
        ''' <summary>
        ''' Field initialisers run in declaration order and before the constructor, so pnlNav
        ''' already exists here, and the buttons appear left to right in the order they are
        ''' declared: |&lt;, &lt;, &gt;, &gt;|.
        ''' </summary>
        Private ReadOnly btnFirst As Button = nuovoPulsante(pnlNav, "|<", 30)
        Private ReadOnly btnPrev As Button = nuovoPulsante(pnlNav, "<", 30)
        Private ReadOnly btnNext As Button = nuovoPulsante(pnlNav, ">", 30)
        Private ReadOnly btnLast As Button = nuovoPulsante(pnlNav, ">|", 30)
        Private ReadOnly pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Right, .AutoSize = True, .WrapContents = False}
        ''' <summary>
        ''' The same rule gives OK, Cancel, Apply, Help in the right-hand panel.
        ''' </summary>
        Private ReadOnly btnOk As Button = nuovoPulsante(pnlButtons, "OK", 75)
        Private ReadOnly btnCancel As Button = nuovoPulsante(pnlButtons, "Cancel", 75)
        Private ReadOnly btnApply As Button = nuovoPulsante(pnlButtons, "Apply", 75)
        Private ReadOnly btnHelp As Button = nuovoPulsante(pnlButtons, "Help", 75)

        Public Sub New()
            Height = 31
            Controls.Add(pnlNav)
            Controls.Add(pnlButtons)
            AddHandler btnFirst.Click, Sub() PerformScroll?.Invoke(PerformScrollType.First)
            AddHandler btnPrev.Click, Sub() PerformScroll?.Invoke(PerformScrollType.Previous)
            AddHandler btnNext.Click, Sub() PerformScroll?.Invoke(PerformScrollType.Next)
            AddHandler btnLast.Click, Sub() PerformScroll?.Invoke(PerformScrollType.Last)
            AddHandler btnOk.Click, Sub() RaiseEvent ButtonOkClick(Me, EventArgs.Empty)
            AddHandler btnApply.Click, Sub() RaiseEvent ButtonApplyClick(Me, EventArgs.Empty)
            AddHandler btnHelp.Click, Sub() RaiseEvent ButtonHelpClick(Me, EventArgs.Empty)
            ' Cancel raises no event of its own. Off a form, FindForm gives Nothing and the click
            ' does nothing.
            AddHandler btnCancel.Click, Sub() FindForm()?.Close()
        End Sub

        ''' <summary>On a form, Cancel is also its Esc button.</summary>
        Protected Overrides Sub OnParentChanged(e As EventArgs)
            MyBase.OnParentChanged(e)
            ' Only a Form that is the direct parent gets this; a form that holds the bar inside
            ' another container is left as it is.
            If TypeOf Parent Is Form Then CType(Parent, Form).CancelButton = btnCancel
        End Sub

        Private Shared Function nuovoPulsante(pnl As FlowLayoutPanel, testo As String, larghezza As Integer) As Button
            Dim b As New Button With {.Text = testo, .Width = larghezza}
            pnl.Controls.Add(b)
            Return b
        End Function

        ''' <summary>False hides the First/Prev/Next/Last buttons.</summary>
        Public Property NavigationBarVisible As Boolean
            Get
                Return pnlNav.Visible
            End Get
            Set(value As Boolean)
                pnlNav.Visible = value
            End Set
        End Property

        ''' <summary>OK needs a valid form, Apply a valid and modified one.</summary>
        Public Sub UpdateNavButtons(isOK As Boolean, modified As Boolean)
            btnOk.Enabled = isOK
            ' Apply is off whenever OK is off, even on a modified form.
            btnApply.Enabled = isOK AndAlso modified
        End Sub

        ''' <summary>Paging also needs a valid form and an element before/after the one at index.</summary>
        Public Sub UpdateNavButtons(index As Integer, count As Integer, isOK As Boolean, modified As Boolean)
            UpdateNavButtons(isOK, modified)
            ' With index 0 and count 5, First and Prev are off and Next and Last are on; with
            ' index 4, 4 < 4 is false, so Next and Last are off. With count 0, every paging button
            ' is off.
            btnFirst.Enabled = isOK AndAlso index > 0
            btnPrev.Enabled = btnFirst.Enabled
            btnNext.Enabled = isOK AndAlso index < count - 1
            btnLast.Enabled = btnNext.Enabled
        End Sub

    End Class

End Namespace
