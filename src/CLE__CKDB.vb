Option Strict Off
Option Explicit On

Imports SytaVan.CLN__STD

Partial Public Class CLE__CKDB
    Inherits CLE__BASN

    ''' <summary>
    ''' Assigned in Init by casting ocldBase once MyBase.Init has run, so it is Nothing before Init.
    ''' </summary>
    Public oCldCkdb As CLD__CKDB
    Public dsShared As DataSet
    Public bHasChanges As Boolean = False 'serve per sapere se un dataset è stato modificato o meno (Devo aggiornarlo oppure no)
    ''' <summary>
    ''' 2 ^ 30 - 1 evaluates to 1073741823, which sets bits 0 to 29, while the Sup and Ptn masks
    ''' start at 0. The Double result is implicitly converted to Integer because Option Strict is
    ''' Off.
    ''' </summary>
    Private Moduli_P As Integer = 2 ^ 30 - 1
    Private ModuliExt_P As Integer = 2 ^ 30 - 1
    Private ModuliSup_P As Integer = 0
    Private ModuliSupExt_P As Integer = 0
    Private ModuliPtn_P As Integer = 0
    Private ModuliPtnExt_P As Integer = 0

    Public ReadOnly Property Moduli() As Integer
        Get
            Return Me.Moduli_P
        End Get
    End Property


    Public ReadOnly Property ModuliExt() As Integer
        Get
            Return Me.ModuliExt_P
        End Get
    End Property


    Public ReadOnly Property ModuliSup() As Integer
        Get
            Return Me.ModuliSup_P
        End Get
    End Property


    Public ReadOnly Property ModuliSupExt() As Integer
        Get
            Return Me.ModuliSupExt_P
        End Get
    End Property


    Public ReadOnly Property ModuliPtn() As Integer
        Get
            Return Me.ModuliPtn_P
        End Get
    End Property


    Public ReadOnly Property ModuliPtnExt() As Integer
        Get
            Return Me.ModuliPtnExt_P
        End Get
    End Property


    Public Overrides Function Init(ByRef App As CLE__APP, ByRef oScriptEngine As INT__SCRIPT, _
     ByRef oCleLbmenu As Object, ByVal strTabella As String, ByVal bRemoting As Boolean, _
     ByVal strRemoteServer As String, ByVal strRemotePort As String) As Boolean

        'aggiorno il nome del DAL: l'applicazione lo passa in automatico quello base
        'va modificato forzosamente
        If Me.strNomeDal = "BD__BASE" Then
            Me.strNomeDal = "BD__CKDB"
        End If
        Call MyBase.Init(App, oScriptEngine, oCleLbmenu, strTabella, bRemoting, strRemoteServer, strRemotePort)
        Me.oCldCkdb = CType(Me.ocldBase, CLD__CKDB)
        Call Me.oCldCkdb.Init(oApp) 'devo pass l'app al DAL

        ' Returns True whatever the base Init does, unless an exception propagates.
        Return True
    End Function

    ''' <summary>
    ''' On success the loaded dataset becomes dsShared. If an error is reported through the remote
    ''' event rather than thrown, nothing is returned, so the function yields False.
    ''' </summary>
    Public Overridable Function Apri(ByVal strDitta As String, ByRef ds As DataSet) As Boolean

        Try
            strDittaCorrente = strDitta
            CaricaDataset(ds)
            Me.dsShared = ds
            'con AddHandler si possono aggiungere più gestori allo stesso evento...
            AddHandler Me.dsShared.Tables("TABELLA").ColumnChanging, AddressOf BeforeColUpdate
            AddHandler Me.dsShared.Tables("TABELLA").ColumnChanged, AddressOf AfterColUpdate
            ' Cleared after loading so that a freshly opened dataset counts as unchanged.
            bHasChanges = False
            Return True
        Catch e As Exception
            If GestErrorCallThrow() Then
                Throw New NTSException(GestError(e, Me, "", oApp.InfoError, "", False))
            Else : Me.ThrowRemoteEvent(New NTSEventArgs("", GestError(e, Me, "", oApp.InfoError, "", False)))
            End If
        End Try

    End Function


End Class
