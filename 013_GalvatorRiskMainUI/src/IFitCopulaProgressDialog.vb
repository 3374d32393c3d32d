''' <summary>
''' Contract for the copula-fit progress dialog: the window polls the fit, and the controller closes it.
''' </summary>
Public Interface IFitCopulaProgressDialog
	Property Canceled() As Boolean
	Sub UpdateWindow()
	Sub CloseWindow(ByVal p_Canceled As Boolean)
End Interface
