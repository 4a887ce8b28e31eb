' Declares the controls and the shared state fields of a Windows Forms form built around a C1
' ribbon, two C1 FlexGrid controls, a Canvas and two buttons. Controls are held in WithEvents
' fields so that Handles clauses in the class can attach event handlers to them, and assigning a
' new instance to one of these fields moves those handlers to it. Dispose releases the components
' container before the base form cleans up.
Imports C1.Toolkit.Util
Imports C1.Win.Ribbon
Imports Dormeto

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Runtime.Versioning.SupportedOSPlatform("windows")>
Partial Public Class Form_GenerazioneMesh
    Inherits Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes MyBase.Dispose run even when disposing the container throws, so the
        ' form's own resources are still released.
        Try
            ' Managed components are disposed only on an explicit Dispose call (disposing True),
            ' and components stays Nothing when no component was added to it, hence the null
            ' check.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'Componenti
    Friend WithEvents C1Ribbon1 As C1.Win.Ribbon.C1Ribbon
    Friend WithEvents RibbonApplicationMenu1 As C1.Win.Ribbon.RibbonApplicationMenu
    Friend WithEvents RibbonBottomToolBar1 As C1.Win.Ribbon.RibbonBottomToolBar
    Friend WithEvents RibbonConfigToolBar1 As C1.Win.Ribbon.RibbonConfigToolBar
    Friend WithEvents RibbonQat1 As C1.Win.Ribbon.RibbonQat
    Friend WithEvents RibbonTab1 As C1.Win.Ribbon.RibbonTab
    Friend WithEvents RibbonGroup1 As C1.Win.Ribbon.RibbonGroup
    Friend WithEvents RibbonTopToolBar1 As C1.Win.Ribbon.RibbonTopToolBar
    Friend WithEvents C1StatusBar1 As C1.Win.Ribbon.C1StatusBar
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Fg_Points As C1.Win.FlexGrid.C1FlexGrid
    Friend WithEvents Fg_Regions As C1.Win.FlexGrid.C1FlexGrid
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents B_Annulla As Button
    Friend WithEvents B_Genera As Button
    Friend WithEvents Canvas1 As Geostru.xDirectCad.Canvas
    Friend WithEvents RTB_Punto As RibbonToggleButton
    Friend WithEvents RTB_Poligono As RibbonToggleButton
    Friend WithEvents RTB_Circonferenza As RibbonToggleButton
    Friend WithEvents RL_MouseCoord As RibbonLabel
    Friend WithEvents RibbonGroup2 As RibbonGroup
    Friend WithEvents RB_Template As RibbonButton
    ''' <summary>
    ''' Declared without WithEvents, so events of the form held here cannot be bound with Handles
    ''' clauses, and it stays Nothing until assigned.
    ''' </summary>
    Private MdiForm1 As MdiForm1
    Friend WithEvents Label_Regione As RibbonLabel
    Friend WithEvents RibbonSeparator1 As RibbonSeparator
    Friend WithEvents RibbonGroup3 As RibbonGroup
    Friend WithEvents RB_Nuovo As RibbonButton
    Friend WithEvents RB_Apri As RibbonButton
    Friend WithEvents RB_Salva As RibbonButton
    Friend WithEvents RB_SalvaConNome As RibbonButton
    Friend WithEvents RB_ApriCartellaPrincipale As RibbonButton
    Friend WithEvents RibbonGroup4 As RibbonGroup
    Friend WithEvents RB_ZoomIn As RibbonButton
    Friend WithEvents RB_ZoomOut As RibbonButton
    Friend WithEvents RB_ZoomAll As RibbonButton
    Friend WithEvents RB_ImpostazioniMesh As RibbonButton
    Friend WithEvents RibbonSeparator2 As RibbonSeparator
    Friend WithEvents RTB_NumeroRegioni As RibbonToggleButton

    Friend WithEvents RB_Importa As RibbonButton
    Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController
    Friend WithEvents RB_AggiungiImmagine As RibbonButton
    Friend WithEvents RB_RimuoviImmagine As RibbonButton
    Friend WithEvents RB_CalibraImmagine As RibbonButton
    Friend WithEvents RTB_Distanza As RibbonToggleButton
    Friend WithEvents RibbonSeparator3 As RibbonSeparator
    Friend WithEvents RTB_TraslaRispettoAUnPunto As RibbonToggleButton
    Friend WithEvents RTB_CancellaPunti As RibbonToggleButton
    Friend WithEvents RibbonSeparator4 As RibbonSeparator
    Friend WithEvents RTB_Snap As RibbonToggleButton

    ''' <summary>
    ''' Public and not initialised here, so it reads False until some code sets it.
    ''' </summary>
    Public mostraNumeroRegioni As Boolean
    Private Const MouseRoundValue As Integer = 6 'Arrotondamento delle coordinate del mouse per snap di punto: 10 = noSnap, 8 = snapCM, 9 = snapmm

    ''' <summary>
    ''' Reads Nothing until an image is assigned.
    ''' </summary>
    Public ImgRiferimento As ImmagineRaster
    ''' <summary>
    ''' Dim at class level makes this field Private, and it starts as False.
    ''' </summary>
    Dim sospendiDisegno As Boolean

    ''' <summary>
    ''' Both fields start at 0 until assigned, so reading them before they are set gives 0.
    ''' </summary>
    Public FattoreGradazione As Single
    Public NumeroElementiApprossimativo As Integer

    ''' <summary>
    ''' Enum fields start at the member whose value is 0 until assigned.
    ''' </summary>
    Public TipoMesh As MeshClass.MeshTypes
    Public TipoElementi As MeshClass.ElementTypes

    Friend WithEvents TutorialArea1 As TutorialArea
    Friend WithEvents RibbonSeparator5 As RibbonSeparator
    Friend WithEvents RibbonSeparator6 As RibbonSeparator
    Friend WithEvents RTB_DividiPoligono As RibbonToggleButton

    ''' <summary>
    ''' The snap and grid settings start as False and 0 until assigned.
    ''' </summary>
    Private SnapPoints As Boolean
    Private GridVisible As Boolean
    Private GridX As Single
    Private GridY As Single
    Private _tool As Form_GenerazioneMesh.Tools
    ''' <summary>
    ''' Holds Nothing until a file path is assigned.
    ''' </summary>
    Private _currentFile As String
End Class
