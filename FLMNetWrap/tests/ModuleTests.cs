using PFLMNetClient;
using Xunit;

public unsafe class ModuleTests
{
    [Fact]
    public void ClientKeptInAWrapperComesBackAsTheSameObject()
    {
        var client = new CPFLMNetClient("127.0.0.1", 4100, 10);
        CMCPFLMNetClient held, copy, assigned;

        Module.dm(&held);
        Module.ea((k*) &held, client);
        Assert.Same(client, Module.ec((k*) &held));

        Module.dm(&copy, &held);
        Assert.Same(client, Module.eb((k*) &copy));

        Module.dm(&assigned);
        Module.dn(&assigned, &held);
        Assert.Same(client, Module.ec((k*) &assigned));

        Module.dr(&held);
        Assert.Equal(0, *(int*) &held);
        Module.dr(&copy);
        Module.dr(&assigned);
    }

    [Fact]
    public void ObjectHandlesCompareByTheirTargetsAndTellANullTarget()
    {
        CMObject first, equal, other, empty;
        Module.cf(&first, 7);
        Module.cf(&equal, 7);
        Module.cf(&other, 8);
        Module.cf(&empty);

        Assert.Equal(1, Module.cv(&first, &equal));
        Assert.Equal(0, Module.ci(&first, &equal));
        Assert.Equal(0, Module.cv(&first, &other));
        Assert.Equal(1, Module.ci(&first, &other));
        Assert.Equal(1, Module.cy(&empty));
        Assert.Equal(0, Module.cy(&first));

        Module.cj(&first);
        Module.cj(&equal);
        Module.cj(&other);
        Module.cj(&empty);
    }
}
