''' <summary>
''' графики общего назначения содержат AABB
''' 
''' таким образом можно делать популярные объекты 
''' 
''' </summary>
Public Class IBounded

End Class
