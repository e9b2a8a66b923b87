' Groups the enumerations shared by the list classes: the node item a search targets, the relation
' a match must satisfy, and where a new node goes relative to a reference node.
Option Strict On
Public Class CListEnum
   Public Enum SearchByWhichItem
      DataSearch = 0
      KeySearch = 1
   End Enum

   Public Enum SearchResultOption
      Equal = 0
      Less = 1
      LessAndEqual = 2
      Greater = 3
      GreaterAndEqual = 4
      NotEqual = 5
   End Enum

   Public Enum NodeInsertAction
      BeforeCurrentNode = 0
      AfterCurrentNode = 1
   End Enum

   Public Enum SearchResultNode
      Equal = 0
      Less = 1
      LessAndEqual = 2
      Greater = 3
      GreaterAndEqual = 4
      NotEqual = 5
   End Enum

   ' Note : SearchResultNode Enum is just only
   '        no use for this project
End Class
