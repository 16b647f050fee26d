Namespace Integracoes.Financeiro

End Namespace
