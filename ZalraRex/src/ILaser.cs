/*
 * Laser contract. It turns the beam on and off, requests status and sets power. It exposes a
 * settable software enable, a read-only hardware enable, and initialized, connected and assist-gas
 * flags. Events report status, errors, initialization and power updates.
 */
namespace ZalraRex
{
    public interface ILaser
    {
        #region Methods

        void TurnOnLaser();

        void TurnOffLaser();

        void GetStatus();

        #endregion Methods

        #region Properties

        double LaserPower { get; set; }

        bool LaserSoftwareEnable { get; set; }

        bool LaserHardwareEnabled { get; }

        string LaserPowerUnits { get; }

        string Name { get; }

        bool IsInitialized { get; }

        bool IsConnected { get; }

        bool IsAssistGasPressureTooLow { get;}

        #endregion Properties


        #region Events

        event EnhancedEventHandler LaserStatusEvent;

        event EnhancedEventHandler LaserErrorEvent;

        event EnhancedEventHandler LaserInitializedEvent;

        event UpdateLaserPowerEventHandlerDelegate UpdateLaserPowerEvent;

        /// <summary>
        /// Init is an ordinary method even though it sits inside the Events region.
        /// </summary>
        void Init();

        #endregion Events
    }
}
