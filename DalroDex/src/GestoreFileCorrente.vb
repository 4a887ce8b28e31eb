''' <summary>
''' Tracks the path of the open document and whether it has unsaved changes, and shows both in the
''' title of the owning MDI form. Each change to either property rewrites the title.
''' </summary>
<Runtime.Versioning.SupportedOSPlatform("Windows")> _
Public Class GestoreFileCorrente


    Private _currentFile As String
    Private mdi As MdiForm1
    Private _fileModificato As Boolean

    Sub New(mdi As MdiForm1)
        Me.mdi = mdi
    End Sub

    ''' <summary>
    ''' Assigning a path marks it unmodified, which also refreshes the title.
    ''' </summary>
    Property CurrentFile As String
        Set(value As String)
            Me._currentFile = value
            FileModificato = False
            AggiornaTitoloMdi()
        End Set
        Get
            Return Me._currentFile
        End Get
    End Property

    Private Sub AggiornaTitoloMdi()
        ' A path that is Nothing or missing on disk shows only the product name, with no path and
        ' no modified marker.
        If Not IO.File.Exists(CurrentFile) Then
            mdi.Text = GetProductName()
        Else
            mdi.Text = GetProductName() & sf(30081) & CurrentFile & (If(FileModificato, sf(30088), ""))
        End If
    End Sub

    Property FileModificato As Boolean
        Set(value As Boolean)
            Me._fileModificato = value
            AggiornaTitoloMdi()
        End Set
        Get
            Return Me._fileModificato
        End Get
    End Property


    ' L'uso di questa FileModificato è del tipo
    ' If Not FileModificato_ConCheckRisultati() Then Return
    Public Function FileModificato_ConCheckRisultati()
        ' If results exist and the user declines, returns False and leaves everything unchanged.
        ' Accepting discards the results first.
        If risultati IsNot Nothing Then
            ' Chiedi se vuole veramente modificare i dati
            If MessageBox.Show(Lr(1554, sf(30090)), GetProductName(), MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return False
            risultati = Nothing
        End If
        FileModificato = True
        Return True
    End Function

End Class
