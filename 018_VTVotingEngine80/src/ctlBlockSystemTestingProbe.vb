' A user control lists which voting systems gave a long or short signal at, or within a look-back
' window before, a given record, and shows each signal as an icon. SetupVoteProbe must run first:
' it builds a new table, adds columns and binds the table to the grid, loads the two icons, and
' then fills the rows from each track's signals. During painting, the owner-draw handler reads
' each signal cell's text ("1" or "-1", written by LoadGrid) to choose the long or short image.
' The table and images are kept in fields between these calls.
Option Strict On
Option Explicit On

Imports VTBase80
Imports VTUtility80
Imports C1.Win.C1TrueDBGrid
Imports System.Drawing
Imports System.Drawing.Drawing2D

Partial Friend Class ctlBlockSystemTestingProbe
    Inherits ctlBase

    ''' <summary>
    ''' Bound to tdbSystems; a new table replaces it on each SetupVoteProbe call.
    ''' </summary>
    Private moSystemsData As DataTable
    ''' <summary>
    ''' Loaded only when Nothing, so repeated setups reuse the same images.
    ''' </summary>
    Private moLongImage As Image
    Private moShortImage As Image


    Protected Overrides Sub TranslateForm()


    End Sub


    Public Sub SetupVoteProbe(ByVal oSignals As CVotingSignalsBase, _
                                 ByVal dBTEndDate As DateTime, _
                                 ByVal oDP As CNSDPBase, _
                                 ByVal nRec As Integer, _
                                 ByVal nLookBack As Integer)

        Dim oPeriod As CPeriod

        moSystemsData = New DataTable

        ' The same period is used both to count the tracks and to build each track in LoadGrid.
        oPeriod = New CPeriod(oDP.Periodicity, oDP.Compression)

        ' Columns must exist before LoadGrid, which writes column 2 only under the same nLookBack
        ' <> 0 test that creates it.
        SetupGridColumns(nLookBack)
        SetupGridDrawing()
        LoadGrid(oDP, oSignals, dBTEndDate, nRec, oPeriod, nLookBack)

    End Sub

    Private Sub SetupGridColumns(ByVal nLookBack As Integer)

        moSystemsData.Columns.Add(TL("System"), System.Type.GetType("System.String"))
        moSystemsData.Columns.Add(TL("Signal"), System.Type.GetType("System.String"))

        'these first two are required
        'add a date if looking back more than one record
        If nLookBack <> 0 Then
            moSystemsData.Columns.Add(TL("Date"), System.Type.GetType("System.DateTime"))
        End If

        tdbSystems.DataSource = moSystemsData

        ' Display column indices follow the table column order, so index 2 is valid only when the
        ' Date column was added.
        tdbSystems.Splits(0).DisplayColumns(0).Width = 215
        tdbSystems.Splits(0).DisplayColumns(1).Width = 30

        If nLookBack <> 0 Then
            'add room for the extra column
            tdbSystems.Splits(0).DisplayColumns(2).Width = 100
        End If

    End Sub

    Private Sub SetupGridDrawing()

        Dim oResources As New VTVotingEngineResource80.VotingEngineResource
        Dim oStream As IO.Stream

        'enable owner draw on these columns here because they are invisible in the designer
        tdbSystems.Splits(0).DisplayColumns(1).OwnerDraw = True

        'load the icons from the resource dll
        If moLongImage Is Nothing Then
            oStream = oResources.GetType.Assembly.GetManifestResourceStream("VTVotingEngineResource80.Long.ico")
            moLongImage = Image.FromStream(oStream)
        End If
        If moShortImage Is Nothing Then
            oStream = oResources.GetType.Assembly.GetManifestResourceStream("VTVotingEngineResource80.Short.ico")
            moShortImage = Image.FromStream(oStream)
        End If

    End Sub

    Private Sub LoadGrid(ByVal oDP As CNSDPBase, _
                                ByVal oSignals As CVotingSignalsBase, _
                                ByVal dBTEndDate As Date, _
                                ByVal nRec As Integer, _
                                ByVal oPeriod As CPeriod, _
                                ByVal nLookBack As Integer)

        Dim oRow As DataRow
        Dim nNumTracks As Integer
        Dim nTrack As Integer
        Dim nSignalEnum As Integer
        Dim oTrack As CVotingSignals.TypeTrack

        nNumTracks = oSignals.NumTracks(oPeriod.Periodicity, oPeriod.Compression)

        For nTrack = 0 To nNumTracks - 1
            oTrack = New CVotingSignals.TypeTrack(oSignals, nTrack, dBTEndDate, oPeriod)
            For nSignalEnum = 0 To oTrack.nNumSignals - 1
                ' A row is kept only for a record in the window nRec - nLookBack to nRec whose
                ' sign is non-zero; for example, nRec = 100 and nLookBack = 3 keep records 97 to
                ' 100, and nLookBack = 0 keeps only record 100.
                If oTrack.anRec(nSignalEnum) >= (nRec - nLookBack) And oTrack.anRec(nSignalEnum) <= nRec And Not modSignals.SigSign(oTrack.anSig(nSignalEnum)) = 0 Then
                    'only add NON ZERO records
                    oRow = moSystemsData.NewRow
                    oRow(0) = oTrack.sSystem
                    ' A sign that is neither Long nor Short leaves the cell empty, so the
                    ' owner-draw handler leaves it to default drawing.
                    oRow(1) = ""
                    If modSignals.SigSign(oTrack.anSig(nSignalEnum)) = enuSigSign.Long Then
                        oRow(1) = "1"
                    End If
                    If modSignals.SigSign(oTrack.anSig(nSignalEnum)) = enuSigSign.Short Then
                        oRow(1) = "-1"
                    End If
                    If nLookBack <> 0 Then
                        ' The date comes from the data provider using the signal's record number.
                        oRow(2) = oDP.Date(oTrack.anRec(nSignalEnum))
                    End If
                    moSystemsData.Rows.Add(oRow)
                ElseIf oTrack.anRec(nSignalEnum) > nRec Then
                    'to leave out future bars
                    Exit For
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Only cells showing "1" or "-1" are marked handled: the background is filled and the icon is
    ''' drawn 2 pixels in from the top-left corner. All other cells keep the grid's own drawing.
    ''' </summary>
    Private Sub tdbSystems_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbSystems.OwnerDrawCell

        Dim sProcName As String = ""

        Try

            Dim oBackBrush As SolidBrush = New SolidBrush(e.Style.BackColor)
            Dim oForeBrush As SolidBrush = New SolidBrush(e.Style.ForeColor)
            Dim oImage As Image = Nothing

            'set the HANDLED flag to prevent default drawing
            If e.Text = "1" Then
                oImage = moLongImage
                e.Handled = True
            ElseIf e.Text = "-1" Then
                oImage = moShortImage
                e.Handled = True
            End If

            If e.Handled Then
                e.Graphics.FillRectangle(oBackBrush, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)
                If oImage IsNot Nothing Then
                    e.Graphics.DrawImage(oImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
                End If

            End If

            oBackBrush.Dispose()
            oForeBrush.Dispose()

        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sProcName)

            ' Only exceptions accepted by FilterNativeException reach this point; the log gets the
            ' stack trace followed by sProcName under a native-exception heading.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)

        End Try


    End Sub

End Class
