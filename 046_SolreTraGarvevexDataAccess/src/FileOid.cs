// The file object instances and the provisioning states of a device are those of DeviceMessaging (054),
// which hold every member this layer uses.
global using FileOid = SolreTra.Tools.Garvevex.DeviceMessaging.FileOid;
global using SubordinateDeviceProvisionerState = SolreTra.Tools.Garvevex.DeviceMessaging.SubordinateDeviceProvisionerState;
