using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
  /// <summary>Represents a Bus (Mstp-Device-Dev-Object with Class: 12) in a Native Model Caf.</summary>
  public class Bus
  {
    /// <summary>
    /// Kept only to hand on to child devices; the bus itself never reads it.
    /// </summary>
    private Caf caf;

    /// <summary>The underlying Dev Object.</summary>
    public Object Object { get; private set; }

    /// <summary>The Root Device which this Bus is a child of.</summary>
    public RootDevice ParentDevice { get; private set; }

    /// <summary>The Bus Model which was used to create this instance (will be null if the instance was not created by a Factory).</summary>
    public BusModel Model { get; private set; }

    /// <summary>Returns the Type member from the Bus Model, otherwise returns Instance 1 = Ieb, 2 = SensorActuator, throws on any other instance.</summary>
    public MstpDataLinkBusTypeSet Type
    {
      // The model wins over the instance guess; a bus with a model whose Type differs from its
      // instance number reports the model's type.
      get
      {
        // used the model if it exists
        if (Model != null)
          return Model.Type;

        // otherwise guess based on instance
        else if (Object.Instance == 1)
          return MstpDataLinkBusTypeSet.Ieb;
        else if (Object.Instance == 2)
          return MstpDataLinkBusTypeSet.SensorActuator;
        else
          throw new Exception(@"Unable to determine the type of this bus.");
      }
    }

    /// <summary>Gets all child devices on this bus; which are returned in the order in which they were added to the caf.</summary>
    public IEnumerable<ChildDevice> Devices
    {
      get
      {
        // Each enumeration builds fresh ChildDevice wrappers without a model, so two passes yield
        // distinct instances over the same underlying objects.
        foreach (Object deviceObject in this.Object.Children)
          yield return new ChildDevice(this.caf, this.ParentDevice, this, deviceObject);
      }
    }

    /// <summary>Adds a new child device to this bus; which will automatically be configured with the Device Model's configuration and an appropriate class.</summary>
    /// <param name="deviceModel"></param>
    /// <returns></returns>
    /// <exception cref="Exception">If the bus being added to is not a SensorActuator (SA) bus, or if the root device cannot have child devices.</exception>
    /// <exception cref="Exception">If the device model being added cannot be as a child device.</exception>
    /// <exception cref="Exception">If the device model does not have a child class.</exception>
    public ChildDevice AddChildDevice(DeviceModel deviceModel)
    {
      // ensure this bus is a SA bus && the root device supports child devices
      (this.Type == MstpDataLinkBusTypeSet.SensorActuator).ThrowOnFalse(() => new Exception(@"Child devices can only be added to a Sensor/Actuator (SA) Bus."));
      // This check reads the Type property, so a bus built outside a factory (Model null) falls
      // back to the instance guess.
      this.ParentDevice.Model.CanBeParentDevice.ThrowOnFalse(() => new Exception(@"The root device cannot have child devices."));

      // make sure the device model can be added
      deviceModel.CanBeChildDevice.ThrowOnFalse(() => new Exception(@"The given device model cannot be added as a child."));
      // ClassWhenChild is nullable; its Value is read below, so this check must stay ahead of the
      // Add call or a missing class would surface as an InvalidOperationException.
      deviceModel.ClassWhenChild.ThrowOnNull(() => new Exception(@"The device model does not contain a child class (ClassWhenChild) entry."));

      // create the child device object
      Object deviceObject = this.Object.Add(deviceModel.ClassWhenChild.Value);

      // create the class and return
      return new ChildDevice(this.caf, this.ParentDevice, this, deviceObject, deviceModel);
    }

    /// <summary>Initializes a new instance and sets the read-only properties (should not call outside of this class or the factory).</summary>
    /// <param name="caf">The Caf this Bus (Dev Object) belongs to.</param>
    /// <param name="parent">The Root Device which this bus is a child of.</param>
    /// <param name="busObject">The Bus (Dev Object) to create this class off of.</param>
    /// <param name="model">The Bus Model which was used to create logic in the Factory (will be null if the instance was not created by a Factory).</param>
    internal Bus(Caf caf, RootDevice parent, Object busObject, BusModel model)
    {
      // No argument is checked for null; a null busObject surfaces later when Type or Devices
      // reads it.
      this.caf = caf;
      this.ParentDevice = parent;
      this.Object = busObject;
      this.Model = model;
    }
  }
}
