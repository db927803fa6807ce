''' <summary>
''' Progress callback handed to the dongle driver's A (create a new project): i is the step to add
''' to the progress bar, a negative i fills it (see Dialog.StepInDlg.StepIn).
''' </summary>
Public Delegate Sub StepInFuc(ByVal i As Integer)

''' <summary>
''' Called by DropGridDlg once it closes: with the picked row, or with Nothing when nothing was
''' picked.
''' </summary>
Public Delegate Sub AfterSelectedHandler(ByVal row As DataRow)

''' <summary>
''' Raised by DataLayer.TableBase (event RowErrorHandler) when saving a changed row failed; the
''' reason is in e.Row.RowError (one of DataLayer.ErrorString).
''' </summary>
Public Delegate Sub RowError(ByVal sender As Object, ByVal e As DataRowChangeEventArgs)
