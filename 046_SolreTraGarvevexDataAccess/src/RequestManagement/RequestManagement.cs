using System;
using System.Threading.Tasks;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.FunctionSpecification;
using SolreTra.Garvevex.DataAccess.LocalRequests;
using SolreTra.GarvevexIII.Constants;
using SolreTra.StateMachineEngine;

namespace SolreTra.Garvevex.DataAccess.RequestManagement
{
    /// <summary>The arguments of one request: which function, on what, with which values.</summary>
    public class RequestArgs
    {
        public RequestArgs(FunctionId functionId, DataReference reference, object[] parameters)
        {
            FunctionId = functionId;
            Reference = reference;
            Parameters = parameters ?? new object[0];
        }

        public FunctionId FunctionId { get; private set; }

        public DataReference Reference { get; private set; }

        public object[] Parameters { get; private set; }
    }

    /// <summary>A handler of some function ids.</summary>
    public interface IRequest
    {
        object Execute(RequestArgs args);
    }

    /// <summary>
    /// A request served inside this process: the function, reference and parameters are set on it,
    /// Execute leaves its answer in result.
    /// </summary>
    public abstract class SimpleLocalRequest : IRequest
    {
        protected ushort functionId;
        protected DataReference reference;
        protected object[] parameters;
        protected string sessionIdString = Guid.Empty.ToString();
        protected object result;

        /// <summary>The session the request belongs to (the request message's SessionId).</summary>
        internal string SessionId
        {
            set { sessionIdString = value; }
        }

        protected abstract void Execute();

        public object Execute(RequestArgs args)
        {
            functionId = (ushort)args.FunctionId;
            reference = args.Reference;
            parameters = args.Parameters;
            Execute();
            return result;
        }
    }

    /// <summary>
    /// Hands each request to the handler that the function table binds to its function id, and
    /// returns the handler's answer.
    /// </summary>
    public class RequestQueue
    {
        private static readonly RequestQueue instance = new RequestQueue();
        private readonly FunctionList functionList = new FunctionList();

        public static RequestQueue Instance
        {
            get { return instance; }
        }

        /// <summary>Runs the request; an id the table does not hold throws KeyNotFoundException.</summary>
        public object CreateRequest(FunctionId functionId, DataReference reference, object[] parameters)
        {
            IRequest request = functionList.GetFunction(functionId).RequestSupplier();
            return request.Execute(new RequestArgs(functionId, reference, parameters));
        }

        /// <summary>Runs the request, giving a timed-out status when it takes longer than the timeout.</summary>
        public object CreateRequest(FunctionId functionId, DataReference reference, object[] parameters, TimeSpan timeout)
        {
            Task<object> task = Task.Run(() => CreateRequest(functionId, reference, parameters));
            if (!task.Wait(timeout))
                return new StatusResult(Status.DeviceCommunicationTimedOut, "The request " + functionId + " timed out.");
            return task.Result;
        }
    }

    /// <summary>
    /// The well-known state machine that runs requests sent to it as events and keeps the last
    /// answer as its state. A RequestMessage is served by the data source Function.xml names for
    /// its function and mode; RequestArgs go to the function table.
    /// </summary>
    public class RequestServer : StateMachine
    {
        private static readonly RequestServer instance = new RequestServer();
        private object lastResult;

        public static RequestServer Instance
        {
            get { return instance; }
        }

        protected override void ProcessEvent(object anEvent, object args)
        {
            var message = args as RequestMessage;
            if (message != null)
            {
                lastResult = new ResponseMessage { Response = Dispatch(message) };
                return;
            }
            var requestArgs = args as RequestArgs;
            if (requestArgs != null)
                lastResult = RequestQueue.Instance.CreateRequest(requestArgs.FunctionId, requestArgs.Reference, requestArgs.Parameters);
        }

        public override object GetState()
        {
            return lastResult;
        }

        /// <summary>Runs a request message on the request class of the data source that serves its function in its mode.</summary>
        internal static object Dispatch(RequestMessage message)
        {
            FunctionInstance function = message.Func;
            DataReference reference = DataReferenceHelper.Parse(function.Ref);
            IFunction resolved = Function.GetFunctionInstance((ushort)function.Id, reference, message.ReqType);
            DataSourceAssemblyItem item = DataAccessDirectoryService.GetDataSourceAssemblyItem(resolved.GetLocalDataSources()[0].ToString());
            Type type = item.DataSourceType ?? typeof(RequestServer).Assembly.GetType(item.ClassName);
            IRequest request = type != null ? (IRequest)Activator.CreateInstance(type, true) : new FCAccessRequestWrapper(item.ClassName, item.AssemblyName);
            var local = request as SimpleLocalRequest;
            if (local != null && message.SessionId != null)
                local.SessionId = message.SessionId;
            return request.Execute(new RequestArgs(function.Id, reference, function.Parameters));
        }
    }

    /// <summary>
    /// Reads and writes attributes and sends commands to the connected device through the
    /// adapter of the connection.
    /// </summary>
    internal class MceRequest : IRequest
    {
        public object Execute(RequestArgs args)
        {
            if (!ConnectionAgent.Instance.IsConnected)
                return new StatusResult(Status.MS_STATUS_NOT_CONNECTED, "Not Connected") { FailedObject = args.Reference };
            IServiceAdapter adapter = ConnectionAgent.Instance.GetServiceAdaptor();
            switch (args.FunctionId)
            {
                case FunctionId.ReadAttributes:
                case FunctionId.MultipleObjectPropertyValueRead:
                    {
                        var items = new GarvevexItems();
                        foreach (object parameter in args.Parameters)
                        {
                            var objectInstance = parameter as ObjectInstance;
                            if (objectInstance != null)
                                items.Add(new GarvevexItem { Reference = objectInstance.Reference ?? args.Reference, ReadObject = objectInstance });
                            else if (parameter is GarvevexItem)
                                items.Add(parameter);
                        }
                        return GarvevexItems.Deserialize(adapter.ReadAttributes(items).ToString());
                    }
                case FunctionId.WriteAttributes:
                    {
                        var objects = new System.Collections.Generic.List<ObjectInstance>();
                        foreach (object parameter in args.Parameters)
                            if (parameter is ObjectInstance)
                                objects.Add((ObjectInstance)parameter);
                        return StatusResult.DeserializeWriteResponse(adapter.WriteAttributes(objects.ToArray()));
                    }
                case FunctionId.SendCommand:
                case FunctionId.Synchronize:
                    return Command.Deserialize(adapter.SendCommand(args.Reference.ToString(), ((Command)args.Parameters[0]).Serialize()));
            }
            return new StatusResult(Status.UnsupportedRequest, "The function id: " + args.FunctionId + " is unknown to MceRequest.") { FailedObject = args.Reference };
        }
    }
}
