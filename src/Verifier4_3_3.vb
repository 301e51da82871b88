' Passes only if the work Excel session's last recorded status holds a custom list equal to the 37
' store names in ExpectedList. The lists are read from WorkOfficeManager.LastStatus.CustomList
' rather than from either document.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_3_3
    Inherits AbstractSpreadsheetVerifier

    ''' <summary>
    ''' Order matters: SequenceEqual compares element by element, so the same names in another order
    ''' do not match, and neither does a list with a name added or missing.
    ''' </summary>
    Public Shared ExpectedList As List(Of String) = _
           New List(Of String)(
               {
                "恵比寿店",
                "新宿西口店",
                "新宿東口店",
                "青山店",
                "代官山店",
                "多摩川店",
                "武蔵小金井店",
                "大宮店",
                "浦和店",
                "武蔵小杉店",
                "港北店",
                "戸塚店",
                "横須賀店",
                "津田沼店",
                "野田店",
                "札幌店",
                "小樽店",
                "青森店",
                "仙台店",
                "長岡店",
                "松本店",
                "岐阜店",
                "沼津店",
                "静岡店",
                "栄店",
                "京都山科店",
                "千里店",
                "豊中店",
                "三宮店",
                "尼崎店",
                "伊丹店",
                "倉敷店",
                "東広島店",
                "松山店",
                "博多店",
                "長崎店",
                "那覇店"
               })

    Protected Overrides Function VerifyInner() As Boolean

        Dim isCreatedList As Boolean = False

        For Each currentList As List(Of String) In Me.WorkOfficeManager.LastStatus.CustomList

            If (Enumerable.SequenceEqual(ExpectedList, currentList)) AndAlso (currentList.Count = ExpectedList.Count) Then

                ' The loop stops at the first matching list. With no match, or an empty
                ' CustomList, isCreatedList stays False.
                isCreatedList = True

                Exit For

            End If

        Next

        Return isCreatedList

    End Function

End Class
