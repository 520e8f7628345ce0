/*
 * Carries an ArrayList of applications and a message text as event data; the constructor sets
 * both, and either can be replaced afterwards through its property.
 */
using System;
using System.Collections;
using Bellatec.MasterInstaller.BusinessLogic.Installers;

namespace Bellatec.MasterInstaller.BusinessLogic
{
    public class InstallEventsArgs : System.EventArgs {
        private string m_Message;
        private ArrayList m_Apps;

        public string Message {
            get { return this.m_Message; }
            set { this.m_Message = value; }
        }

        public ArrayList Apps {
            get { return m_Apps; }
            set { m_Apps = value; }
        }


        public InstallEventsArgs(ArrayList apps, string message)
        {
            m_Apps = apps;
            m_Message = message;
        }
    }
}
