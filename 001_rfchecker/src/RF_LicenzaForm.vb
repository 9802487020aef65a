''' <summary>
''' Shows a dialog whose public properties the caller sets before the form loads. On load,
''' inizializza copies those properties into the picture, checkbox, rich text, title and labels, and
''' copies every row of an optional source ListView into ListView1. While the form is open, add
''' appends more rows. When abilitato is False, neither step touches the controls. Button1 closes
''' the form.
''' </summary>
Public Class RF_LicenzaForm

    Public Property testo As String = String.Empty
    Public Property titolo As String = String.Empty
    Public Property visto As Boolean = False
    Public Property immagine As Image = My.Resources.certificato
    Public Property codice_cliente As String = String.Empty
    Public Property release As String = String.Empty
    Public Property abilitato As Boolean = True
    Public Property listview_sorgente As ListView = Nothing

    ''' <summary>
    ''' Each value is used by add as the image index of a new row.
    ''' </summary>
    Public Enum index_immagine
        certificato = 0
        sea = 1
        logo2 = 2
        preloader = 3
        calendar16 = 4
        info = 5
        monitor = 6
        cancella = 7
        download = 8
    End Enum


    Private Sub RF_LicenzaForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        inizializza()
        Application.DoEvents()
        Button1.Select()
    End Sub

    Private Sub inizializza()
        If abilitato Then
            Me.PictureBox1.Image = immagine
            Me.VistoCheckBox.Checked = visto
            Me.RichTextBox1.Text = testo
            Me.Text = titolo
            Me.ClienteLabel.Text = codice_cliente
            Me.ReleaseLabel.Text = release
            If listview_sorgente IsNot Nothing Then
                Dim item As ListViewItem
                Dim item_sorgente As ListViewItem
                Dim subitem As ListViewItem.ListViewSubItem

                For Each item_sorgente In listview_sorgente.Items
                    ' The clone's subitems are replaced one by one with new subitems attached to
                    ' the copy, carrying the source text, colours and font.
                    item = item_sorgente.Clone
                    For Each subitem In item_sorgente.SubItems
                        item.SubItems(item_sorgente.SubItems.IndexOf(subitem)) = New ListViewItem.ListViewSubItem(item, subitem.Text, subitem.ForeColor, subitem.BackColor, subitem.Font)
                    Next
                    Me.ListView1.Items.Add(item)
                    ' Moving TopItem to each added row leaves the last copied row in view.
                    Me.ListView1.TopItem = item
                Next
            End If
            Me.ListView1.Focus()
        End If
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The default of -1 means no image: add("x") takes the Else branch and creates a row without
    ''' an image index.
    ''' </summary>
    Public Sub add(ByVal testo As String, Optional ByVal image_index As index_immagine = CType(-1, index_immagine))
        If abilitato Then
            Try
                Dim item As ListViewItem
                If image_index >= 0 Then
                    item = New ListViewItem(String.Empty, image_index)
                Else
                    item = New ListViewItem(String.Empty)
                End If

                ' The first column stays empty, and the text goes into the second.
                item.SubItems.Add(testo)
                Me.ListView1.Focus()
                Me.ListView1.Items.Add(item)
                Me.ListView1.TopItem = item
            Catch ex As Exception

            End Try
            ' Processing pending messages lets the list repaint between consecutive add calls.
            Application.DoEvents()
        End If
    End Sub

    Private Sub RichTextBox1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles RichTextBox1.LinkClicked
        ' The clicked link text is handed straight to Process.Start to be opened.
        Process.Start(e.LinkText)
    End Sub

End Class
