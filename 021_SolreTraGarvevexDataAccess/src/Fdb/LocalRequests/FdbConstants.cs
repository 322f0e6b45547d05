namespace SolreTra.Garvevex.DataAccess.Fdb.LocalRequests
{
    /// <summary>The status flag a simulated discovery reports its devices under.</summary>
    internal enum statusflag : ushort
    {
        PRESENTVALUE = 85,
    }

    /// <summary>Whether a discovered device is in balance with the field database.</summary>
    internal enum ControllableState : ushort
    {
        BALANCED = 0,
        UNBALANCED = 1,
    }

    /// <summary>Basic service commands answered from the field database.</summary>
    internal enum BasicServiceMgmtType : ushort
    {
        GET_DISCOVERY_LIST = 673,
    }

    /// <summary>Properties every object has.</summary>
    internal enum StandardProperties
    {
        description = 28,
        standardVersion = 3671,
    }

    /// <summary>Properties of the CAF root object.</summary>
    internal enum CAFProperty
    {
        alternateACSVersion = 4128,
        alternateDMCSVersion = 4129,
    }

    /// <summary>Properties of a control sequence (system) object.</summary>
    internal enum ControlSequenceProperties
    {
        deviceInstance = 32589,
        startingNetwork = 32590,
        apStatus = 32591,
        apMapping = 32592,
        locale = 60066,
    }
}
