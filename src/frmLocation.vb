' Declares a location form's private state fields and its child controls, and supplies the
' constructor and disposal. The constructor runs the base Form constructor and then
' InitializeComponent, so the control fields below stay Nothing until that call returns. Dispose
' releases the component container only when disposing is requested, then always passes on to the
' base Form. The controls are Public and mostly WithEvents, so code outside the class can reach
' them and handlers can attach through Handles clauses.
Imports VB = Microsoft.VisualBasic
#Region "Imports"
Imports LunaCal.Main
Imports LunaCal.modLocations
Imports LunaCal.modTimeZone
#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmLocation
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Module-level Dim fields in a class are Private. The Boolean fields start as False and the
    ''' Short as 0 on each new form instance.
    ''' </summary>
    Dim blnAllowChange As Boolean
    Dim intNTZ As Short
    Dim blnNameValid As Boolean
    Dim blnResultSet As Boolean
    Dim udtMyLocation As Main.Location
    ''' <summary>
    ''' The neighborhood, city and country kinds each get an index array and an inverse index array.
    ''' They are declared without bounds, so each is Nothing until it is ReDim'd or assigned, and
    ''' reading one before then throws.
    ''' </summary>
    Dim intNeighborhoodIndex() As Integer
    Dim intNeighborhoodInverseIndex() As Integer
    Dim intCityIndex() As Integer
    Dim intCityInverseIndex() As Integer
    Dim intCountryIndex() As Integer
    Dim intCountryInverseIndex() As Integer

#Region "Windows Form Designer generated code "
    ''' <summary>
    ''' InitializeComponent must run after MyBase.New, because it creates controls on a form that
    ''' already exists.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' When Disposing is False, Dispose is running from finalization, so managed objects are
        ' left alone.
        If Disposing Then
            ' The container is Nothing when no designer components were added, and this check
            ' keeps Dispose from throwing in that case.
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        ' Runs whatever the value of Disposing, so the base Form always releases its own
        ' resources.
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Declared without WithEvents, so no Handles clause can bind to ToolTip1's events.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' With WithEvents, assigning a new control to one of these fields moves any Handles-bound
    ''' handlers from the old control to the new one.
    ''' </summary>
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cboCountry As System.Windows.Forms.ComboBox
    Public WithEvents cboCity As System.Windows.Forms.ComboBox
    Public WithEvents optManual As System.Windows.Forms.RadioButton
    Public WithEvents optAuto As System.Windows.Forms.RadioButton
    Public WithEvents fraAutoTZ As System.Windows.Forms.GroupBox
    Public WithEvents optDST As System.Windows.Forms.RadioButton
    Public WithEvents optST As System.Windows.Forms.RadioButton
    Public WithEvents fraDST As System.Windows.Forms.GroupBox
    Public WithEvents optBehind As System.Windows.Forms.RadioButton
    Public WithEvents optAhead As System.Windows.Forms.RadioButton
    Public WithEvents fraAhead As System.Windows.Forms.GroupBox
    Public WithEvents txtTZM As System.Windows.Forms.TextBox
    Public WithEvents txtTZH As System.Windows.Forms.TextBox
    Public WithEvents txtTZ As System.Windows.Forms.TextBox
    Public WithEvents lblTZM As System.Windows.Forms.Label
    Public WithEvents lblTZ2 As System.Windows.Forms.Label
    Public WithEvents lblTZH As System.Windows.Forms.Label
    Public WithEvents fraTZ As System.Windows.Forms.GroupBox
    Public WithEvents txtHeight As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Radio buttons that share a parent container check exclusively, so only one button per group
    ''' box can be selected at a time.
    ''' </summary>
    Public WithEvents optWest As System.Windows.Forms.RadioButton
    Public WithEvents optEast As System.Windows.Forms.RadioButton
    Public WithEvents txtLongSec As System.Windows.Forms.TextBox
    Public WithEvents txtLongMin As System.Windows.Forms.TextBox
    Public WithEvents txtLongDeg As System.Windows.Forms.TextBox
    Public WithEvents txtLong As System.Windows.Forms.TextBox
    Public WithEvents lblLongDeg2 As System.Windows.Forms.Label
    Public WithEvents lblLongSec As System.Windows.Forms.Label
    Public WithEvents lblLongMin As System.Windows.Forms.Label
    Public WithEvents lblLongDeg As System.Windows.Forms.Label
    Public WithEvents fraLongitude As System.Windows.Forms.GroupBox
    Public WithEvents optSouth As System.Windows.Forms.RadioButton
    Public WithEvents optNorth As System.Windows.Forms.RadioButton
    Public WithEvents txtLatDeg As System.Windows.Forms.TextBox
    Public WithEvents txtLatMin As System.Windows.Forms.TextBox
    Public WithEvents txtLatSec As System.Windows.Forms.TextBox
    Public WithEvents txtLat As System.Windows.Forms.TextBox
    Public WithEvents lblLat2 As System.Windows.Forms.Label
    Public WithEvents lblLatDeg As System.Windows.Forms.Label
    Public WithEvents lblLatMin As System.Windows.Forms.Label
    Public WithEvents lblLatSec As System.Windows.Forms.Label
    Public WithEvents fraLatitude As System.Windows.Forms.GroupBox
    Public WithEvents optDeg As System.Windows.Forms.RadioButton
    Public WithEvents optDMS As System.Windows.Forms.RadioButton
    Public WithEvents cmdDefault As System.Windows.Forms.Button
    Public WithEvents Decimalmode As System.Windows.Forms.GroupBox
    Public WithEvents Entrymode As System.Windows.Forms.GroupBox
    Public WithEvents optName As System.Windows.Forms.RadioButton
    Public WithEvents optlatlong As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Unlike the other controls, these were declared after the Latitude, Longitude and Decimal
    ''' mode groups. Their order here does not affect layout, which is set when the controls are
    ''' created.
    ''' </summary>
    Public WithEvents cboNeighborhood As System.Windows.Forms.ComboBox
    Public WithEvents lblCountry As System.Windows.Forms.Label
    Public WithEvents lblCity As System.Windows.Forms.Label
    Public WithEvents lblHeightM As System.Windows.Forms.Label
    Public WithEvents lblHeight As System.Windows.Forms.Label
    Public WithEvents lblNeighborhood As System.Windows.Forms.Label
#End Region

End Class
