''' <summary>
''' PSysMaterial and TrailMaterial have no members and no base class.
''' </summary>
Public Class PSysMaterial

End Class

Public Class TrailMaterial

End Class

''' <summary>
''' поставлять будет разработчик движка
''' </summary>
Public Class BloomPPM

End Class

''' <summary>
''' поставлять будет разработчик движка
''' </summary>
Public Class CameraShakePPM

End Class

''' <summary>
''' поставлять будет разработчик игры, но для картинок может быть встроен в движок
''' </summary>
Public Class ImagePPM
	Inherits PostProcessMaterial

End Class

''' <summary>
''' This is the base for post-process materials such as ImagePPM.
''' </summary>
Public Class PostProcessMaterial
	Inherits BaseMaterial

End Class
