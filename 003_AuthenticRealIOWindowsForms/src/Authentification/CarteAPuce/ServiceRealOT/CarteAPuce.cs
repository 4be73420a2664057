/*
 * Holds the DN, the signature image and the role of a card read by ServiceRealOTManager, none of
 * which can change after construction. GetInfos runs a new web-service lookup with policy 3 on
 * every call.
 */
using System.Drawing;
using System.Xml.Serialization;
using Authentic.Real.IO.Authentification.CarteAPuce;
using Authentic.Utile;
using Authentic.Utile.IO;
using Common.Logging;
using ServiceRealOT;

namespace Authentic.Real.IO.Windows.Forms.Authentification.CarteAPuce.ServiceRealOT
{
	public class CarteAPuce : ICarteAPuce
	{
		ServiceRealOTManager ServiceRealOT { get; }

		internal CarteAPuce(ServiceRealOTManager sr2009, string _dn, Image sign, bool _isNotaire)
		{
			this.ServiceRealOT = sr2009;
			this.Dn = _dn;
			this._signature = sign;
			this.IsNotaire = _isNotaire;
		}

		private Image _signature;
		public Image Signature
		{
			get
			{
				return _signature;
			}
		}

		public string Dn { get; }

		public bool IsNotaire { get; }

		/// <summary>
		/// Derived from IsNotaire, so exactly one of the two is true.
		/// </summary>
		public bool IsClerc { get { return !IsNotaire; } }

		public InfosCarte GetInfos()
		{
			var infos = ServiceRealOT.GetInfosCarteWsOid(3);
			return infos;
		}
	}
}
