// Stand-in for the framework's UdpBinding (System.ServiceModel.Channels.dll), which Mono lacks: only
// what SPIComConfig.CreateBinding uses. It sets the two sizes by name, then builds a CustomBinding
// from the elements made here (a text encoder, which it replaces, and the UDP transport).
using System.ServiceModel.Channels;

namespace System.ServiceModel
{
    public class UdpBinding : Binding
    {
        public long MaxBufferPoolSize { get; set; } = 512 * 1024;
        public long MaxReceivedMessageSize { get; set; } = 65536;

        public override string Scheme => "soap.udp";

        public override BindingElementCollection CreateBindingElements()
        {
            var transport = new UdpTransportBindingElement
            {
                MaxBufferPoolSize = MaxBufferPoolSize,
                MaxReceivedMessageSize = MaxReceivedMessageSize,
            };
            return new BindingElementCollection { new TextMessageEncodingBindingElement(), transport };
        }
    }
}

namespace System.ServiceModel.Channels
{
    /// <summary>The UDP transport element: holds the sizes; it opens no channels here.</summary>
    public class UdpTransportBindingElement : TransportBindingElement
    {
        public UdpTransportBindingElement() { }

        protected UdpTransportBindingElement(UdpTransportBindingElement other) : base(other) { }

        public override string Scheme => "soap.udp";

        public override BindingElement Clone() => new UdpTransportBindingElement(this);
    }
}
