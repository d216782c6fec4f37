/*
 * Wraps one remote address validation object behind plain properties that callers fill in and read
 * back. Initialize registers a TCP channel and activates one remote object on the server at
 * RemoteMachineName:PortNumber. Validate copies the options and the address onto that proxy, calls
 * its Validate, and copies the corrected address and the result codes back into the same
 * properties. Both methods catch every exception and go through Failed, which stores the message
 * in ServerError, writes it to the error log and returns false. Initialize must succeed before
 * Validate, or Validate fails as not initialized.
 */
using System;
using System.Collections;
using System.Runtime.Remoting.Activation;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using AddressValidation;

namespace AddressValidationClient
{
    /// <summary>
    /// Client of the address validation server (001): Initialize opens the TCP channel and creates
    /// one client-activated Accumail, StreetRite or SatoriAV on RemoteMachineName:PortNumber
    /// (Satori when Satori is set, else Accumail when AccumailGold is set, else StreetRite).
    /// Validate passes the options and the address to that object, validates, and reads the
    /// address and the codes back. Failures are written to the ErrorLog and left in ServerError.
    /// </summary>
    public class AddressValidationWrapper
    {
        /// <summary>
        /// One log per wrapper. Failed is its only writer here, and it passes the calling method's
        /// name as the function and the class name as the module.
        /// </summary>
        private readonly ErrorLog _errorLog = new ErrorLog();
        /// <summary>
        /// A single Initialize sets at most one of these proxies, and none of them is ever cleared.
        /// Validate uses the first non-null one in the order _satoriAV, _accumail, _streetRite. A
        /// wrapper initialized again with other flags can therefore keep using an earlier Satori or
        /// Accumail proxy.
        /// </summary>
        private Accumail _accumail;
        private StreetRite _streetRite;
        private SatoriAV _satoriAV;

        /// <summary>
        /// Only Initialize reads these connection settings, so changing them afterwards has no
        /// effect until Initialize runs again.
        /// </summary>
        public int PortNumber { get; set; }
        public string ChannelName { get; set; }
        public string RemoteMachineName { get; set; }
        public bool AccumailGold { get; set; }
        public bool Satori { get; set; }

        /// <summary>
        /// Every Validate copies these options to the remote object, but each branch takes its own
        /// subset. The Accumail branch takes the first six, the StreetRite branch takes only
        /// Use_Mixed_Case, and the Satori branch takes Enable_DPV, Enable_RDI, Capitalize,
        /// AssignCounty, AssignLot and CityFormat.
        /// </summary>
        public bool Standardize_Streets { get; set; }
        public bool Use_Alias { get; set; }
        public bool Use_Mixed_Case { get; set; }
        public bool Enable_DPV { get; set; }
        public bool Enable_RDI { get; set; }
        public bool Show_Errors { get; set; }
        public bool Capitalize { get; set; } = true;
        public bool AssignCounty { get; set; }
        public bool AssignLot { get; set; }
        public int CityFormat { get; set; }

        /// <summary>
        /// These are both input and output. Validate sends them and then overwrites them with the
        /// server's values, so a second Validate works on the standardized address. ResidentialFlag
        /// is sent and read back only on the Satori branch.
        /// </summary>
        public string CompanyName { get; set; }
        public string Address1 { get; set; }
        public string Address2 { get; set; }
        public string Address3 { get; set; }
        public string City { get; set; }
        public string State { get; set; }
        public string ZipCode { get; set; }
        public string Plus4 { get; set; }
        public bool ResidentialFlag { get; set; }

        /// <summary>
        /// Results are set only inside this class, and each branch fills a different set. The
        /// Satori branch does not set Corrections or RDI, and the StreetRite branch does not set
        /// DPVCodes, FootNotes or RDI. Only the Satori branch sets ErrorCodeMessage. A field that a
        /// branch leaves unset keeps its earlier value, which is null on a new wrapper.
        /// </summary>
        public long ExpirationDays { get; private set; }
        public string Corrections { get; private set; }
        public string RDI { get; private set; }
        public string DPVCodes { get; private set; }
        public string FootNotes { get; private set; }
        public string ErrorCode { get; private set; }
        public string ErrorCodeMessage { get; private set; }
        public string ServerError { get; private set; }

        public bool Initialize()
        {
            try
            {
                // Clearing this first keeps a message from an earlier failure from surviving a
                // successful call.
                ServerError = "";
                // RegisterChannel refuses a second channel with the same name. A channel already
                // registered under ChannelName, for example by another wrapper in the same
                // process, is reused instead.
                if (ChannelServices.GetChannel(ChannelName) == null)
                {
                    ChannelServices.RegisterChannel(new TcpChannel(new Hashtable { { "name", ChannelName } }, null, null), false);
                }
                object[] url = { new UrlAttribute("tcp://" + RemoteMachineName + ":" + PortNumber) };
                // Satori takes precedence over AccumailGold when both are set, and StreetRite is
                // used when neither is set.
                if (Satori)
                {
                    _satoriAV = (SatoriAV)Activator.CreateInstance(typeof(SatoriAV), null, url);
                    _satoriAV.Initialize();
                    _satoriAV.IsSatoriExpired();
                    ExpirationDays = _satoriAV.ExpirationDays;
                }
                else if (AccumailGold)
                {
                    _accumail = (Accumail)Activator.CreateInstance(typeof(Accumail), null, url);
                    _accumail.Initialize();
                    ExpirationDays = _accumail.ExpirationDays;
                }
                else
                {
                    _streetRite = (StreetRite)Activator.CreateInstance(typeof(StreetRite), null, url);
                    _streetRite.Initialize();
                    // This branch reads no expiration from the server and reports 0.
                    ExpirationDays = 0;
                }
                return true;
            }
            catch (Exception ex)
            {
                // Any exception ends here, whether from channel setup, activation or the remote
                // Initialize, such as when nothing listens on the port.
                return Failed("Initialize", ex.Message, ex.StackTrace);
            }
        }

        public bool Validate()
        {
            try
            {
                ServerError = "";
                bool found;
                if (_satoriAV != null)
                {
                    _satoriAV.EnableDPV = Enable_DPV;
                    _satoriAV.EnableRDI = Enable_RDI;
                    _satoriAV.Capitalize = Capitalize;
                    _satoriAV.AssignCounty = AssignCounty;
                    _satoriAV.AssignLot = AssignLot;
                    _satoriAV.CityFormat = CityFormat;
                    _satoriAV.CompanyName = CompanyName;
                    _satoriAV.Address1 = Address1;
                    _satoriAV.Address2 = Address2;
                    _satoriAV.Address3 = Address3;
                    _satoriAV.City = City;
                    _satoriAV.State = State;
                    _satoriAV.ZipCode = ZipCode;
                    _satoriAV.Plus4 = Plus4;
                    _satoriAV.ResidentialFlag = ResidentialFlag;
                    // Each property access on the proxy is a round trip to the remote object,
                    // which keeps the values between calls. All inputs must therefore be set
                    // before Validate, and results are read only after it.
                    found = _satoriAV.Validate();
                    CompanyName = _satoriAV.CompanyName;
                    Address1 = _satoriAV.Address1;
                    Address2 = _satoriAV.Address2;
                    Address3 = _satoriAV.Address3;
                    City = _satoriAV.City;
                    State = _satoriAV.State;
                    ZipCode = _satoriAV.ZipCode;
                    Plus4 = _satoriAV.Plus4;
                    ResidentialFlag = _satoriAV.ResidentialFlag;
                    DPVCodes = _satoriAV.DPVCodes;
                    FootNotes = _satoriAV.DPVFootnotes;
                    ErrorCode = _satoriAV.ErrorCodes;
                    ErrorCodeMessage = _satoriAV.ErrorCodeMessage;
                    ServerError = _satoriAV.ServerError;
                }
                else if (_accumail != null)
                {
                    _accumail.StandardizeStreets = Standardize_Streets;
                    _accumail.UseAlias = Use_Alias;
                    _accumail.UseMixedCase = Use_Mixed_Case;
                    _accumail.EnableDPV = Enable_DPV;
                    _accumail.EnableRDI = Enable_RDI;
                    _accumail.ShowErrors = Show_Errors;
                    _accumail.CompanyName = CompanyName;
                    _accumail.Address1 = Address1;
                    _accumail.Address2 = Address2;
                    _accumail.Address3 = Address3;
                    _accumail.City = City;
                    _accumail.State = State;
                    _accumail.ZipCode = ZipCode;
                    _accumail.Plus4 = Plus4;
                    found = _accumail.Validate();
                    CompanyName = _accumail.CompanyName;
                    Address1 = _accumail.Address1;
                    Address2 = _accumail.Address2;
                    Address3 = _accumail.Address3;
                    City = _accumail.City;
                    State = _accumail.State;
                    ZipCode = _accumail.ZipCode;
                    Plus4 = _accumail.Plus4;
                    Corrections = _accumail.Corrections;
                    RDI = _accumail.RDI;
                    DPVCodes = _accumail.DPVCodes;
                    FootNotes = _accumail.FootNotes;
                    ErrorCode = _accumail.ErrorCode;
                    ServerError = _accumail.ServerError;
                }
                else if (_streetRite != null)
                {
                    _streetRite.UseMixedCase = Use_Mixed_Case;
                    _streetRite.CompanyName = CompanyName;
                    _streetRite.Address1 = Address1;
                    _streetRite.Address2 = Address2;
                    _streetRite.Address3 = Address3;
                    _streetRite.City = City;
                    _streetRite.State = State;
                    _streetRite.ZipCode = ZipCode;
                    _streetRite.Plus4 = Plus4;
                    found = _streetRite.Validate();
                    CompanyName = _streetRite.CompanyName;
                    Address1 = _streetRite.Address1;
                    Address2 = _streetRite.Address2;
                    Address3 = _streetRite.Address3;
                    City = _streetRite.City;
                    State = _streetRite.State;
                    ZipCode = _streetRite.ZipCode;
                    Plus4 = _streetRite.Plus4;
                    Corrections = _streetRite.Corrections;
                    ErrorCode = _streetRite.ErrorCode;
                    ServerError = _streetRite.ServerError;
                }
                else
                {
                    // Reaching this point means no Initialize has succeeded. The catch below logs
                    // the exception under "Validate" and turns it into false.
                    throw new InvalidOperationException("AddressValidationWrapper has not been initialized.");
                }
                // A not-found result with an empty ServerError is an ordinary miss. It returns
                // false without logging, and the reason stays in ErrorCode; for example, empty
                // address lines give "6". A not-found result with a server message is logged as a
                // failure.
                if (!found && !string.IsNullOrEmpty(ServerError))
                {
                    return Failed("Validate", ServerError, "");
                }
                return found;
            }
            catch (Exception ex)
            {
                return Failed("Validate", ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// The return value is always false, so callers can return Failed(...) directly.
        /// ServerError is overwritten with the message, so after any failure it holds the text that
        /// was logged.
        /// </summary>
        private bool Failed(string function, string message, string stackTrace)
        {
            ServerError = message;
            _errorLog.LogError(function, "AddressValidationWrapper", message, stackTrace);
            return false;
        }
    }
}
