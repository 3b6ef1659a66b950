' Counts nested busy requests and sets the Windows Forms cursor through the Pointer property. Busy
' raises the count and shows the hourglass. Done lowers the count and restores the default pointer
' only when it reaches zero, so nested Busy/Done pairs keep the wait cursor until the outermost
' Done. Pointer keeps the chosen value and maps it to a Cursors value, and any value without its
' own case gets the default cursor.
Imports System.Windows.Forms

''' <summary>
''' The busy cursor shared through goMouse: Busy shows the wait cursor and Done brings the default
''' back once every Busy has had its Done.
''' </summary>
Public Class CBusy
    Implements INSMouse

    ''' <summary>
    ''' Busy calls not yet matched by a Done: Busy, Busy, Done leaves 1, so the wait cursor stays.
    ''' </summary>
    Private mnBusyCount As Integer
    Private mnPointer As enuMousePointers = enuMousePointers.enuDefault

    Public Sub Busy() Implements INSMouse.Busy
        mnBusyCount += 1
        Pointer = enuMousePointers.enuHourGlass
    End Sub

    Public Sub Done() Implements INSMouse.Done
        ' An extra Done cannot push the count below zero, but it still resets the pointer to the
        ' default.
        If mnBusyCount > 0 Then
            mnBusyCount -= 1
        End If
        If mnBusyCount = 0 Then
            Pointer = enuMousePointers.enuDefault
        End If
    End Sub

    Public Property Pointer() As enuMousePointers Implements INSMouse.Pointer
        Get
            Return mnPointer
        End Get
        Set(ByVal Value As enuMousePointers)
            ' The requested value is stored before mapping, so Get returns it even when Case Else
            ' shows the default cursor.
            mnPointer = Value
            Select Case Value
                Case enuMousePointers.enuHourGlass
                    Cursor.Current = Cursors.WaitCursor
                Case enuMousePointers.enuArrowHourGlass
                    Cursor.Current = Cursors.AppStarting
                Case enuMousePointers.enuArrowQuestion
                    Cursor.Current = Cursors.Help
                Case enuMousePointers.enuCrossHair
                    Cursor.Current = Cursors.Cross
                Case enuMousePointers.enuIBeam
                    Cursor.Current = Cursors.IBeam
                Case enuMousePointers.enuNoDrop
                    Cursor.Current = Cursors.No
                ' These two pointer values share the SizeAll cursor.
                Case enuMousePointers.enuSizeAll, enuMousePointers.enuSizePointer
                    Cursor.Current = Cursors.SizeAll
                Case enuMousePointers.enuSizeNESW
                    Cursor.Current = Cursors.SizeNESW
                Case enuMousePointers.enuSizeNS
                    Cursor.Current = Cursors.SizeNS
                Case enuMousePointers.enuSizeNWSE
                    Cursor.Current = Cursors.SizeNWSE
                Case enuMousePointers.enuSizeWE
                    Cursor.Current = Cursors.SizeWE
                Case enuMousePointers.enuUpArrow
                    Cursor.Current = Cursors.UpArrow
                Case Else
                    Cursor.Current = Cursors.Default
            End Select
        End Set
    End Property
End Class
