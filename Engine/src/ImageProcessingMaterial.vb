' Declares a material type that adds nothing to its inherited PostProcessMaterial behavior.
#Region "Using Statements"
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Content
#End Region ' Using Statements

Public Class ImageProcessingMaterial
    Inherits PostProcessMaterial

End Class
