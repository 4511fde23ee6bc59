' Holds the fixed state of a dialog form: index constants for its toolbar buttons and tabs, and
' fields for the selected server and team, the team and notify lists, custom and standard fields,
' saved label and text box positions, the current capture document and the current patient with
' its entry and view modes.
Imports LandaRen.Core
Imports SkateLib
Imports RenbeTra.SmartFieldPackEditor.DateTimePack
Imports System.Net.Mail
Imports ABCpdf
Imports DTI.ImageMan.Twain
Imports DTI.ImageMan.Twain.Args
Imports LandaRen.GaltaTec.PatientFrameControl
Imports Gnostice.PDFOne
Imports Gnostice.PDFOne.Rendering

Partial Public Class frmDialog
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

#Region "Constants"
    'Toolbar button instances
    Private Const TB_BTN_SAVE As Integer = 0
    Private Const TB_BTN_CANCEL As Integer = 1
    ''' <summary>
    ''' Separators take indexes too, so each button constant counts the separators before it; FIND
    ''' is 3 because SAVE, CANCEL and SEP1 hold 0 to 2.
    ''' </summary>
    Private Const TB_BTN_SEP1 As Integer = 2
    Private Const TB_BTN_FIND As Integer = 3
    Private Const TB_BTN_SEP2 As Integer = 4
    Private Const TB_BTN_ADD As Integer = 5
    Private Const TB_BTN_REMOVE As Integer = 6
    Private Const TB_BTN_SEP3 As Integer = 7
    Private Const TB_BTN_LOGIN As Integer = 8
    Private Const TB_BTN_SEP4 As Integer = 9
    Private Const TB_BTN_HELP As Integer = 10
    Private Const TB_BTN_CLEAR As Integer = 11

    ''' <summary>
    ''' Tab indexes run from 0 to 3 in the order patient, notify, fax, server.
    ''' </summary>
    Private Const TAB_PATIENT As Integer = 0
    Private Const TAB_NOTIFY As Integer = 1
    Private Const TAB_FAX As Integer = 2
    Private Const TAB_SERVER As Integer = 3
#End Region 'Constants

#Region "Declarations"
    Private mobjSkateItem As SkatePackage
    Private mobjSelectedServer As cServer
    Private mobjSelectedTeam As cTeam
    Private mobjTeamList As cTeamList
    Private mobjNotifyList As cNotifyList
    Private mobjCustomFields As cCustomFields
    Private mobjStandardFields As cStandardFields
    ''' <summary>
    ''' Point is a structure, so these fields hold their own copies of the coordinates.
    ''' </summary>
    Private mlblLocation As Point
    Private mtxtLocation As Point
    Private mobjCurrentDoc As CaptureDoc
#End Region 'Declarations

#Region "Properties"

    ''' <summary>
    ''' Current patient; its data entry mode and view mode are kept in the two fields below.
    ''' </summary>
    Private currPatient As Patient

#Region "Patient Property"
    Private mPatientDataEntryType As PatientDataEntryMode

    Private patientViewType As PatientViewMode

#End Region

#End Region 'Properties

End Class
