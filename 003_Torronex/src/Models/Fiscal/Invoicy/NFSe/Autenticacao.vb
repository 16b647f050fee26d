Namespace Models.Fiscal.Invoicy.NFSe

End Namespace
