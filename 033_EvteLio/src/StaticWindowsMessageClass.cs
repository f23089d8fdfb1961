/*
 * Gives each named window message used for control requests a process-independent numeric ID. It
 * registers the name with Windows on first use and caches the ID for later calls. Windows returns
 * the same ID to every process that registers the same string, so the other programs can exchange
 * these messages by name. Zero serves as the "not yet registered" sentinel because
 * RegisterWindowMessage returns zero on failure, so a failed registration is retried on the next
 * call. The byte constants name five consecutive states, 0 to 4, of a pending notify request.
 */
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace EvteLio
{
	public static class StaticWindowsMessageClass
	{
		/// <summary>
		/// SetLastError lets the Win32 error be read after a zero result.
		/// </summary>
		[DllImport("user32.dll", CharSet = CharSet.Auto, SetLastError = true)]
		private static extern uint RegisterWindowMessage(string lpString);

		/// <summary>
		/// Each getter follows the same pattern: it registers the string only while the cached
		/// value is zero, then returns the cached ID.
		/// </summary>
		public static uint WM_ECTDN_WINDOWSTATE()
		{
			if (StaticWindowsMessageClass.WM_ECTDN_WINDOWSTATE_val == 0U)
			{
				StaticWindowsMessageClass.WM_ECTDN_WINDOWSTATE_val = StaticWindowsMessageClass.RegisterWindowMessage("EFI_ECTDN_WINDOWSTATE");
			}
			return StaticWindowsMessageClass.WM_ECTDN_WINDOWSTATE_val;
		}

		public static uint WM_ECTDN_CLOSE()
		{
			if (StaticWindowsMessageClass.WM_ECTDN_CLOSE_val == 0U)
			{
				StaticWindowsMessageClass.WM_ECTDN_CLOSE_val = StaticWindowsMessageClass.RegisterWindowMessage("EFI_ECTDN_CLOSE");
			}
			return StaticWindowsMessageClass.WM_ECTDN_CLOSE_val;
		}

		public static uint WM_ECTDN_LANGUAGE()
		{
			if (StaticWindowsMessageClass.WM_ECTDN_LANGUAGE_val == 0U)
			{
				StaticWindowsMessageClass.WM_ECTDN_LANGUAGE_val = StaticWindowsMessageClass.RegisterWindowMessage("EFI_ECTDN_LANGUAGE");
			}
			return StaticWindowsMessageClass.WM_ECTDN_LANGUAGE_val;
		}

		public static uint WM_ECTDN_NOTIFY_REQUEST()
		{
			if (StaticWindowsMessageClass.WM_ECTDN_NOTIFY_REQUEST_val == 0U)
			{
				StaticWindowsMessageClass.WM_ECTDN_NOTIFY_REQUEST_val = StaticWindowsMessageClass.RegisterWindowMessage("EFI_ECTDN_NOTIFY_REQUEST");
			}
			return StaticWindowsMessageClass.WM_ECTDN_NOTIFY_REQUEST_val;
		}

		public static uint WM_ECTDN_CEILING()
		{
			if (StaticWindowsMessageClass.WM_ECTDN_CEILING_val == 0U)
			{
				StaticWindowsMessageClass.WM_ECTDN_CEILING_val = StaticWindowsMessageClass.RegisterWindowMessage("EFI_ECTDN_CEILING");
			}
			return StaticWindowsMessageClass.WM_ECTDN_CEILING_val;
		}

		public static uint WM_ECTDN_ALIGN_TOP()
		{
			if (StaticWindowsMessageClass.WM_ECTDN_ALIGN_TOP_val == 0U)
			{
				StaticWindowsMessageClass.WM_ECTDN_ALIGN_TOP_val = StaticWindowsMessageClass.RegisterWindowMessage("EFI_ECTDN_ALIGN_TOP");
			}
			return StaticWindowsMessageClass.WM_ECTDN_ALIGN_TOP_val;
		}

		public static uint WM_ECTDN_ALIGN_LEFT()
		{
			if (StaticWindowsMessageClass.WM_ECTDN_ALIGN_LEFT_val == 0U)
			{
				StaticWindowsMessageClass.WM_ECTDN_ALIGN_LEFT_val = StaticWindowsMessageClass.RegisterWindowMessage("EFI_ECTDN_ALIGN_LEFT");
			}
			return StaticWindowsMessageClass.WM_ECTDN_ALIGN_LEFT_val;
		}

		public static uint WM_ECTDN_ALIGN_HEIGHT()
		{
			if (StaticWindowsMessageClass.WM_ECTDN_ALIGN_HEIGHT_val == 0U)
			{
				StaticWindowsMessageClass.WM_ECTDN_ALIGN_HEIGHT_val = StaticWindowsMessageClass.RegisterWindowMessage("EFI_ECTDN_ALIGN_HEIGHT");
			}
			return StaticWindowsMessageClass.WM_ECTDN_ALIGN_HEIGHT_val;
		}

		public static uint WM_ECTDN_ALIGN_WIDTH()
		{
			if (StaticWindowsMessageClass.WM_ECTDN_ALIGN_WIDTH_val == 0U)
			{
				StaticWindowsMessageClass.WM_ECTDN_ALIGN_WIDTH_val = StaticWindowsMessageClass.RegisterWindowMessage("EFI_ECTDN_ALIGN_WIDTH");
			}
			return StaticWindowsMessageClass.WM_ECTDN_ALIGN_WIDTH_val;
		}

		public static uint WM_ECTDN_RELOAD_DEVICE()
		{
			if (StaticWindowsMessageClass.WM_ECTDN_RELOAD_DEVICE_val == 0U)
			{
				StaticWindowsMessageClass.WM_ECTDN_RELOAD_DEVICE_val = StaticWindowsMessageClass.RegisterWindowMessage("EFI_ECTDN_RELOAD_DEVICE");
			}
			return StaticWindowsMessageClass.WM_ECTDN_RELOAD_DEVICE_val;
		}

		/// <summary>
		/// ProjectLibrary.extern_pending_notify_flag starts at this value.
		/// </summary>
		public const byte RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_0_AZZERATA = 0;

		public const byte RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_1_IMPOSTATA = 1;

		public const byte RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_2_ESAUDIBILE = 2;

		public const byte RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_3_EFFETTUATA = 3;

		public const byte RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_4_RESETTATA = 4;

		/// <summary>
		/// Each cached ID stays zero until its getter first succeeds.
		/// </summary>
		private static uint WM_ECTDN_WINDOWSTATE_val = 0U;

		private static uint WM_ECTDN_CLOSE_val = 0U;

		private static uint WM_ECTDN_LANGUAGE_val = 0U;

		private static uint WM_ECTDN_NOTIFY_REQUEST_val = 0U;

		private static uint WM_ECTDN_CEILING_val = 0U;

		private static uint WM_ECTDN_ALIGN_TOP_val = 0U;

		private static uint WM_ECTDN_ALIGN_LEFT_val = 0U;

		private static uint WM_ECTDN_ALIGN_HEIGHT_val = 0U;

		private static uint WM_ECTDN_ALIGN_WIDTH_val = 0U;

		private static uint WM_ECTDN_RELOAD_DEVICE_val = 0U;
	}
}
