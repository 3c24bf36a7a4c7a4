// Stand-in for the Chromium browser control (CefSharp.WinForms) used by QBOnlineHelper's AuthFormChrome.
// Its native engine does not run here: the control draws nothing, and loading an address only makes
// it the current address and raises AddressChanged, so the form sees the sign-in redirect.
using System;
using System.Windows.Forms;

namespace CefSharp
{
    public class AddressChangedEventArgs : EventArgs
    {
        public AddressChangedEventArgs(string address) { Address = address; }
        public string Address { get; }
    }
}

namespace CefSharp.WinForms
{
    public class ChromiumWebBrowser : Control
    {
        public ChromiumWebBrowser(string address) { Address = address; }

        public string Address { get; private set; }

        public event EventHandler<AddressChangedEventArgs> AddressChanged;

        public void Load(string address)
        {
            Address = address;
            AddressChanged?.Invoke(this, new AddressChangedEventArgs(address));
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            BeginInvoke(new Action(() => Load(Address)));
        }
    }
}
