Imports AspenTech.EDR.Drawing
Partial Public Class ApleExchangerDiagram
    Implements System.ComponentModel.INotifyPropertyChanged

End Class
