/*
 * Unit tests that call Module's helpers on stack-allocated native structs through pointers. They
 * check that a client stored in a CMCPFLMNetClient survives construction, copying and assignment
 * as the very same object. They also check that CMObject handles compare by target and report a
 * null target, with each result returned as the int 1 or 0.
 */
using PFLMNetClient;
using Xunit;

public unsafe class ModuleTests
{
    [Fact]
    public void ClientKeptInAWrapperComesBackAsTheSameObject()
    {
        var client = new CPFLMNetClient("127.0.0.1", 4100, 10);
        CMCPFLMNetClient held, copy, assigned;

        Module.CMCPFLMNetClient_Construct(&held);
        // Constructs empty and assigns afterwards, where Program passes the client straight to
        // GCRootCPFLMNetClient_Construct.
        Module.GCRootCPFLMNetClient_Assign((GCRootCPFLMNetClient*) &held, client);
        Assert.Same(client, Module.GCRootCPFLMNetClient_Dereference((GCRootCPFLMNetClient*) &held));

        Module.CMCPFLMNetClient_Construct(&copy, &held);
        // Reads the copy through Target rather than Dereference, so both accessors are checked to
        // yield the stored client.
        Assert.Same(client, Module.GCRootCPFLMNetClient_Target((GCRootCPFLMNetClient*) &copy));

        Module.CMCPFLMNetClient_Construct(&assigned);
        Module.CMCPFLMNetClient_Assign(&assigned, &held);
        Assert.Same(client, Module.GCRootCPFLMNetClient_Dereference((GCRootCPFLMNetClient*) &assigned));

        Module.CMCPFLMNetClient_Destruct(&held);
        // Destruct leaves the 4-byte slot reading as 0.
        Assert.Equal(0, *(int*) &held);
        Module.CMCPFLMNetClient_Destruct(&copy);
        Module.CMCPFLMNetClient_Destruct(&assigned);
    }

    [Fact]
    public void ObjectHandlesCompareByTheirTargetsAndTellANullTarget()
    {
        CMObject first, equal, other, empty;
        // Targets 7 and 7 should compare equal, while 7 and 8 should not.
        Module.CMObject_Construct(&first, 7);
        Module.CMObject_Construct(&equal, 7);
        Module.CMObject_Construct(&other, 8);
        // Built with no value, which IsNull then reports as 1.
        Module.CMObject_Construct(&empty);

        Assert.Equal(1, Module.CMObject_Equals(&first, &equal));
        Assert.Equal(0, Module.CMObject_NotEquals(&first, &equal));
        Assert.Equal(0, Module.CMObject_Equals(&first, &other));
        Assert.Equal(1, Module.CMObject_NotEquals(&first, &other));
        Assert.Equal(1, Module.CMObject_IsNull(&empty));
        Assert.Equal(0, Module.CMObject_IsNull(&first));

        Module.CMObject_Destruct(&first);
        Module.CMObject_Destruct(&equal);
        Module.CMObject_Destruct(&other);
        Module.CMObject_Destruct(&empty);
    }
}
