' Exposes two read-only flags on the graphing preferences dialog, each reporting whether a feature
' pack is licensed by asking the shared m_Context when read.
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.MainUI
Imports System.ComponentModel

Partial Public Class GraphingPreferencesDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog
    Implements IGraphingPreferencesDialog

    'Context needed to check for feature licensing
    Private ReadOnly Property RegressionMappedValuesSupported() As Boolean
        Get
            ' Evaluated on every read, not cached, so m_Context must already be set.
            Return m_Context.PackFeatureIsLicensed(DT.Core.PackFeature.Crystal_Ball_Regression)
        End Get
    End Property
    ''' <summary>
    ''' Same pattern, checking a different pack feature.
    ''' </summary>
    Private ReadOnly Property ContributionToVarianceSupported() As Boolean
        Get
            Return m_Context.PackFeatureIsLicensed(DT.Core.PackFeature.Risk_Analysis_Driver_Ranking)
        End Get
    End Property

End Class
