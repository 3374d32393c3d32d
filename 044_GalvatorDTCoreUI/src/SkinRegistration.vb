' Registers the skins in the GalvatorSkinProject assembly with DevExpress's default skin manager
' when constructed.
Imports System.ComponentModel
Imports DevExpress.Skins

Public Class SkinRegistration
   Inherits Component

   Public Sub New()

      SkinManager.Default.RegisterAssembly(GetType(DevExpress.UserSkins.GalvatorSkinProject).Assembly)

   End Sub

End Class
