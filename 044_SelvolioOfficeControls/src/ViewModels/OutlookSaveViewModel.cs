/*
 * Drives a save panel for mail. The two save commands raise SaveMailItem so that a subscriber does
 * the saving, with a flag saying whether to close the mail afterwards. The settings command opens
 * the Outlook settings dialog on its own thread and, when the dialog is accepted, sends the
 * current configuration through OutlookServer.
 */
using GalaSoft.MvvmLight.Command;
using log4net;
using Selvolio.Central.Trace.Utility;
using Selvolio.Office.Controls.Classes;
using Selvolio.Office.Outlook;
using Selvolio.Office.Outlook.Common;
using Selvolio.Shared.View;
using galvolin.common.ramain;
using System;
using System.Threading;
using System.Windows;
using System.Windows.Forms;

namespace Selvolio.Office.Controls.ViewModels
{
    public class OutlookSaveViewModel : ViewModelBase
    {
        /// <summary>
        /// Subscribers receive closeMail false for plain saving and true for save-and-close; the
        /// view model itself neither saves nor closes anything.
        /// </summary>
        public delegate void SaveMailItemEventHandler(object sender, bool closeMail);
        public event SaveMailItemEventHandler SaveMailItem;

        public RelayCommand<Window> SaveToEAkteCommand { get; private set; }

        public RelayCommand<Window> SaveToEAkteAndCloseCommand { get; private set; }

        public RelayCommand<Window> OpenSettingsCommand { get; private set; }

        public OutlookServer OutlookServer { get; set; }

        public Request OutlookRequest { get; set; }

        public OutlookSaveViewModel()
        {
            InitCommands();
        }

        private void InitCommands()
        {
            SaveToEAkteCommand = new RelayCommand<Window>(SaveToEAkte);
            SaveToEAkteAndCloseCommand = new RelayCommand<Window>(SaveToEAkteAndClose);
            OpenSettingsCommand = new RelayCommand<Window>(OpenSettingsDialog);
        }

        /// <summary>
        /// Nothing happens when no window is passed or no handler is attached.
        /// </summary>
        private void SaveToEAkte(Window window)
        {
            if (window != null && SaveMailItem != null)
            {
                SaveMailItem(this, false);
            }
        }

        private void SaveToEAkteAndClose(Window window)
        {
            if (window != null && SaveMailItem != null)
            {
                SaveMailItem(this, true);
            }
        }

        /// <summary>
        /// Returns right after starting the thread, without waiting for the dialog. Errors inside
        /// the thread are logged only when TraceMe is set and are never shown. Errors in creating
        /// or starting the thread are logged the same way and also shown in a message box.
        /// </summary>
        private void OpenSettingsDialog(Window window)
        {
            try
            {
               
                Thread settingsThread = new Thread(delegate ()
                {
                    #region Delegate Thread Config
                    try
                    {
                        Window outlookOptions = new OutlookSettingsDialog(IntPtr.Zero);
                        outlookOptions.ShowDialog();
                        // On acceptance the configuration is read again, serialized to JSON and
                        // sent as a REFRESH response. OutlookServer must be assigned by then,
                        // otherwise the resulting exception ends in the thread's catch.
                        if (outlookOptions.DialogResult == true)
                        {
                            Response notifyResponse = new Response();
                            var config = ConfigurationService.GetConfig();
                            notifyResponse.Data = SerilalizationHelper.JsonSerialize(config);
                            notifyResponse.Type = ResponseType.REFRESH;
                            OutlookServer.SendResponse(notifyResponse);
                        }

                    }
                    catch (Exception ex)
                    {
                        if (OutlookFunctions.TraceMe)
                        {
                            log.Error("Serverfehler: " + ex.ToString());
                        }
                    }
                    #endregion
                });

                //Thread muss als STA gesetzt werden
                settingsThread.SetApartmentState(ApartmentState.STA);
                settingsThread.Start();
            }
            catch (Exception ex)
            {
                if (OutlookFunctions.TraceMe)
                {
                    log.Error("Serverfehler: " + ex.ToString());
                }
                RARuntime.Instance.RAMsgBoxEx(ex.ToString(), "OpenSettingsDialog", MessageBoxButtons.OK);
            }
        }
        /// <summary>
        /// One logger per declaring type, shared by all instances and by the settings thread.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
    }
}
