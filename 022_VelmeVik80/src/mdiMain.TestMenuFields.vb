' Declares the items of a test menu as public WithEvents fields on the main MDI form, a partial
' class that derives from frmDirectX. Because the fields are WithEvents, a method with a Handles
' clause naming one of them is attached to that item's events when the field is assigned, and
' detached from the old item when the field is reassigned. Nothing here creates or assigns the
' items, so each field stays Nothing until it is set. Option Strict Off allows late binding and
' implicit narrowing conversions throughout this file.
Option Strict Off
Option Explicit On

Imports VTBase80.VTDataStructures80
Imports VTBase80.VTBaseStructures
Imports VTBase80.VS
Imports VTBase80.VTBase
Imports VTBase80.TypeUtilities
Imports VTBase80.FileUtilities
Imports VTBase80.VTPath
Imports VTBase80.TimeUtilities
Imports VTBase80.VTMeasurements
Imports VTBase80.VTMeasurement
Imports VTBase80.VTTBO
Imports VTBase80.VTTBOs
Imports VTBase80.VTIndicator
Imports VTBase80.VTMainForm

Partial Public Class mdiMain
	Inherits frmDirectX

    ' Shared UserInterface Attributes

    Public WithEvents mnuTestDataFeeds As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestEditList As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The error-handling items come in Solved and Unsolved pairs, one pair for each area. VB
    ''' identifiers are case-insensitive, so the mixed casing of "UnSolved" and "Unsolved" makes no
    ''' difference to references or Handles clauses.
    ''' </summary>
    Public WithEvents mnuTestErrorHandlingSolved As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestErrorHandlingUnsolved As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestErrorHandlingExchangeMgrSolved As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestErrorHandlingExchangeMgrUnSolved As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestErrorHandlingLoadSaveSolved As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestErrorHandlingLoadSaveUnsolved As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestErrorHandlingGraphsSolved As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestErrorHandlingGraphsUnsolved As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestErrorHandlingIndicatorSolved As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestErrorHandlingIndicatorUnsolved As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestErrorHandlingMeasureSolved As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestErrorHandlingMeasureUnsolved As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestErrorHandlingControlsSolved As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestErrorHandlingControlsUnsolved As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestErrorHandlingReportingEngineSolved As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestErrorHandlingReportingEngineUnSolved As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Declaring a field after its sibling items has no effect on where it appears in a menu. That
    ''' order comes only from how items are added to a ToolStrip's Items collection.
    ''' </summary>
    Public WithEvents mnuTestErrorHandling As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestExchangeInfo As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestFileMenus As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestGraphicalObjects As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestIndicators As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestLinks As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestMeasurementsAllShortRun As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestMeasurementsAllFullRun As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' This field is a ToolStripSeparator, not a ToolStripMenuItem. A loop that casts every item of
    ''' a menu to ToolStripMenuItem would fail when it reaches this one.
    ''' </summary>
    Public WithEvents mnuTestMeasurementSeparator As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Only the item with suffix 0 has a field here, so it is the only one of that name pattern
    ''' that a Handles clause can name.
    ''' </summary>
    Public WithEvents mnuTestMeasurementSpecific0 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestMeasurements As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestPageUpDown As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestSizing As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestSmoke As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents mnuTestFullTest As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestTBOs As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestTransforms As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestProfiles As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestUserInterfaceSpecificRandom As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestUserInterfaceRandom As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestUserInterface As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Being public, this field and every other one here can be read or replaced from outside the
    ''' form. Replacing a field rebinds any Handles-based handlers to the new item.
    ''' </summary>
    Public WithEvents mnuTest As System.Windows.Forms.ToolStripMenuItem

End Class
