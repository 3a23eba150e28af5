namespace velvaNex.Base.ProjectBase.MaintainBaseSoap
{
    using System.CodeDom.Compiler;

    [GeneratedCode("System.Web.Services", "4.8.4084.0")]
    public delegate void MintDeleteDataCompletedEventHandler(object sender, MintDeleteDataCompletedEventArgs e);
}
