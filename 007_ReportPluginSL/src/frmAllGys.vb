''' <summary>
''' Holds five integer levels for a settings dialog. The caller seeds them with loadSet, which
''' writes both the public fields and the matching spinners, then reads the fields back after the
''' form closes. OK copies the spinner values into the fields before closing, while Cancel closes
''' without copying.
''' </summary>
Public Class frmAllGys
    ''' <summary>
    ''' These defaults stand if loadSet is never called.
    ''' </summary>
    Public LevelF As Integer = 2
    Public LevelLS As Integer = 2
    Public LevelDL As Integer = 2
    Public LevelJJ As Integer = 1
    Public LevelJD As Integer = 1

    ''' <summary>
    ''' The fields change only here and in loadSet, so Cancel keeps the loaded levels.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, _
          ByVal e As System.EventArgs) Handles btnOK.Click
        ' Spinner values are implicitly converted to Integer on assignment.
        LevelDL = NupDL.Value
        LevelF = nupFoundation.Value
        LevelJD = nupJD.Value
        LevelJJ = nupJJ.Value
        LevelLS = nupLS.Value
        Me.Close()
    End Sub
    Public Sub loadSet(ByVal _LevelDL As Integer, ByVal _LevelF As Integer, ByVal _LevelJJ As Integer, ByVal _LevelJD As Integer, ByVal _LevelLS As Integer)
        LevelDL = _LevelDL
        LevelF = _LevelF
        LevelJJ = _LevelJJ
        LevelJD = _LevelJD
        LevelLS = _LevelLS
        ' The spinners get the same values so the dialog opens showing the current levels.
        NupDL.Value = _LevelDL
        nupFoundation.Value = _LevelF
        nupJD.Value = _LevelJD
        nupJJ.Value = _LevelJJ
        nupLS.Value = _LevelLS
    End Sub
    Private Sub BtnCancel_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles BtnCancel.Click
        Me.Close()
    End Sub

End Class
