''' <summary>
''' Dijalozite na klasata Msg: poraka (naslov i detali) so edno ili dve kopcinja.
''' Kopceto DA vraka DialogResult.Yes, NE vraka No, Esc vraka Cancel (koga e dozvoleno).
''' </summary>
Public Class MsgOsnova
    Inherits Form

    ''' <summary>
    ''' These texts are read only in OnLoad, so they must be set before the form is shown.
    ''' </summary>
    Public Poraka As String = ""
    Public Poraka2 As String = ""
    Public Naslov As String = ""
    Public DA As String = "OK"
    ''' <summary>
    ''' Nothing means no NE button: OnLoad then builds a single centered DA button.
    ''' </summary>
    Protected sNE As String = Nothing
    ''' <summary>
    ''' When False, Esc does nothing and closing with a Cancel result is refused, so the user must
    ''' press a button.
    ''' </summary>
    Protected bMozeEsc As Boolean = True
    Protected bFokusNaNe As Boolean

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        ' KeyPreview lets OnKeyDown see Esc even when a button has focus.
        Me.KeyPreview = True
        Me.Font = New Font(TekProm.fontTek, 10)
    End Sub

    Protected Function Labela(ByVal Tekst As String, ByVal Gore As Integer, ByVal Debel As Boolean) As Label
        Dim l As New Label
        l.Text = Tekst
        l.AutoSize = False
        l.SetBounds(15, Gore, 420, 44)
        If Debel Then l.Font = New Font(Me.Font, FontStyle.Bold)
        Me.Controls.Add(l)
        Return l
    End Function

    Protected Function Kopce(ByVal Tekst As String, ByVal Levo As Integer, ByVal Gore As Integer, ByVal Rez As DialogResult) As Button
        Dim k As New Button
        k.Text = Tekst
        k.SetBounds(Levo, Gore, 110, 30)
        ' In a modal form, a button's DialogResult closes the form with that result when the
        ' button is clicked.
        k.DialogResult = Rez
        Me.Controls.Add(k)
        Return k
    End Function

    ''' <summary>
    ''' Controls are built here rather than in the constructor, so texts and options set after
    ''' construction still appear.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Me.Text = Naslov
        Me.ClientSize = New Size(450, 150)
        Labela(Poraka, 12, True)
        Labela(Poraka2, 58, False)
        ' DA returns Yes and is the AcceptButton, so Enter chooses it unless another button has
        ' focus.
        Dim kDa As Button = Kopce(DA, 95, 108, DialogResult.Yes)
        Me.AcceptButton = kDa
        If sNE IsNot Nothing Then
            ' At x=245 the NE button mirrors DA at 95: both are 110 wide and sit symmetrically
            ' around the center 225.
            Dim kNe As Button = Kopce(sNE, 245, 108, DialogResult.No)
            If bFokusNaNe Then Me.ActiveControl = kNe
        Else
            ' A lone button is centered: (450 - 110) / 2 = 170.
            kDa.Left = 170
        End If
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        ' Setting DialogResult on a modal form closes it with Cancel.
        If e.KeyCode = Keys.Escape AndAlso bMozeEsc Then
            Me.DialogResult = DialogResult.Cancel
            e.Handled = True
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' Closing a modal form from its title bar also yields Cancel. When Esc is not allowed,
        ' that close is refused too.
        If Me.DialogResult = DialogResult.Cancel AndAlso Not bMozeEsc Then e.Cancel = True
        MyBase.OnFormClosing(e)
    End Sub

    ''' <summary>
    ''' Pod Mono tastaturata ne se vrakja sama vo formata od koja e prasano: po zatvoranjeto (i
    ''' po ona sto povikuvacot go pravi so odgovorot) odi vo aktivnoto pole na aktivnata forma.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' The focus target is the active MDI child of oForm. With no usable oForm, or no active
        ' child, nothing is done.
        Dim Forma As Form = If(oForm Is Nothing OrElse oForm.IsDisposed, Nothing, oForm.ActiveMdiChild)
        If Forma Is Nothing OrElse Not Forma.IsHandleCreated Then Return
        Forma.BeginInvoke(New MethodInvoker(Sub()
                                                ' The check is repeated inside the delegate because
                                                ' the form may close before the delegate runs.
                                                If Not Forma.IsDisposed AndAlso Forma.ActiveControl IsNot Nothing Then Forma.ActiveControl.Focus()
                                            End Sub))
    End Sub
End Class

''' <summary>Prasanje DA / NE; DefDaNe e kopceto vo fokus.</summary>
Public Class MsgKraj
    Inherits MsgOsnova

    Public Sub New(ByVal DefDaNe As DaNe)
        MyBase.New()
        ' With DaNe.Ne the NE button starts focused, so a careless Enter answers No; otherwise the
        ' DA button, the first focusable control, has focus.
        bFokusNaNe = (DefDaNe = wArhiva5.DaNe.Ne)
        ' The default NE text can be changed through the NE property before the dialog is shown.
        sNE = "NE"
    End Sub

    Public Property NE() As String
        Get
            Return sNE
        End Get
        Set(ByVal Value As String)
            sNE = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this to False blocks both Esc and closing from the title bar.
    ''' </summary>
    Public Property MozeEsc() As Boolean
        Get
            Return bMozeEsc
        End Get
        Set(ByVal Value As Boolean)
            bMozeEsc = Value
        End Set
    End Property
End Class

''' <summary>Izvestuvanje so edno kopce, podeleno na naslov i detali.</summary>
Public Class MsgKopce
    Inherits MsgOsnova
End Class

''' <summary>Izvestuvanje so edno kopce, celo vo edna poraka.</summary>
Public Class MsgOpst
    Inherits MsgOsnova
End Class

''' <summary>Izbor megu dve opcii; Izbrano e 1 ili 2.</summary>
Public Class MsgDveOpc
    Inherits MsgOsnova

    ''' <summary>
    ''' This is set from DefIzbor in the constructor and reset from the radios when the dialog
    ''' closes.
    ''' </summary>
    Public Izbrano As Integer
    Private rb1 As New RadioButton
    Private rb2 As New RadioButton

    Public Sub New(ByVal Naslov As String, ByVal GorePoraka As String, ByVal GorePoraka2 As String, ByVal Poraka1 As String, ByVal Opc1 As String, ByVal Poraka2 As String, ByVal Opc2 As String, ByVal Izbor As String, ByVal DefIzbor As String, ByVal TxtKopce As String)
        MyBase.New()
        Me.Naslov = Naslov
        Me.Poraka = GorePoraka
        Me.Poraka2 = GorePoraka2 & " " & Izbor
        Me.DA = TxtKopce
        rb1.Text = Poraka1 & " " & Opc1
        rb2.Text = Poraka2 & " " & Opc2
        ' The radios sit at y=108 and 134, where the button row would be, so OnLoad moves the
        ' button down and makes the form taller.
        rb1.SetBounds(30, 108, 400, 24)
        rb2.SetBounds(30, 134, 400, 24)
        ' DefIzbor "2", or the same text as Opc2, selects option 2. Any other value, including "1"
        ' or an empty string, selects option 1.
        Izbrano = IIf(DefIzbor = "2" OrElse DefIzbor = Opc2, 2, 1)
        rb1.Checked = (Izbrano = 1)
        rb2.Checked = (Izbrano = 2)
        Me.Controls.Add(rb1)
        Me.Controls.Add(rb2)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' The base OnLoad runs first because it creates the DA button that becomes AcceptButton,
        ' which is then moved below the radios.
        MyBase.OnLoad(e)
        Me.ClientSize = New Size(450, 210)
        CType(Me.AcceptButton, Button).Top = 170
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        ' The value comes from the radios on every close, including Esc or Cancel, so Izbrano
        ' always holds the last selection.
        Izbrano = IIf(rb2.Checked, 2, 1)
        MyBase.OnFormClosed(e)
    End Sub
End Class
