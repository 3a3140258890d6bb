// Does the part of the native Windows program that loads the wrapper, which isn't here: keeps a
// CPFLMNetClient in a CMCPFLMNetClient through Module's GC-handle helpers, sends the hello and a
// licence request through it, then frees the handle.
// Usage: FLMNetWrapExample <server> <port> <serial number> <access code>
using System;
using PFLMNetClient;

internal static class Program
{
    private static unsafe int Main(string[] args)
    {
        if (args.Length != 4)
        {
            Console.WriteLine("Usage: FLMNetWrapExample <server> <port> <serial number> <access code>");
            return 2;
        }

        CMCPFLMNetClient wrapper;
        Module.GCRootCPFLMNetClient_Construct((GCRootCPFLMNetClient*) &wrapper, new CPFLMNetClient(args[0], long.Parse(args[1]), 10));

        long code = 0;
        string text = "";
        bool result = Module.GCRootCPFLMNetClient_Dereference((GCRootCPFLMNetClient*) &wrapper).SendHelloMessage(ref code, ref text);
        Console.WriteLine($"Hello: {result} (code {code}) {text}");
        result = Module.GCRootCPFLMNetClient_Dereference((GCRootCPFLMNetClient*) &wrapper).SendLicenseRequestMessage(args[2], args[3], Environment.MachineName,
                                                                    Environment.UserName, ref code, ref text);
        Console.WriteLine($"License request: {result} (code {code}) {text}");

        Module.CMCPFLMNetClient_Destruct(&wrapper);
        return 0;
    }
}
