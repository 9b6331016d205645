Partial Public Module UCClientUi
End Module 'UCClientUi
