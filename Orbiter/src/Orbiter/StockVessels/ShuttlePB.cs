using System;
using Orbiter.Interfaces;
using Orbiter.Wrapper;

namespace Orbiter.StockVessels
{
    /// <summary>
    /// The stock shuttle: it requests SetClassCaps alone and leaves every other callback to the
    /// host's default.
    /// </summary>
    public class ShuttlePB : Vessel2Base
    {
        /// <summary>
        /// Lift curve: angle of attack in degrees against lift coefficient, linear in between;
        /// the stall is at 15 degrees either way.
        /// </summary>
        private static readonly double[] angles = { -180, -30, -15, 0, 15, 30, 180 };
        private static readonly double[] lift = { 0, 0, -0.8, 0, 0.8, 0, 0 };

        unsafe public ShuttlePB() : base(null) {
        }
        public override Vessel2Callback CallbackSetting {
            get { return Vessel2Callback.SetClassCaps; }
        }
        public override void SetClassCaps(IntPtr configuration) {
            This.Size = 3.5;
            This.EmptyMass = 500;
            This.SetDefaultPropellantResource(This.CreatePropellantResource(750));
            This.CW = new CW(0.3, 0.3, 0.6, 0.9);
            This.WingAspect = 0.7;
            This.WingEffectiveness = 2.5;
            This.AddMesh("ShuttlePB");
        }
        public override double LiftCoefficient(double angleOfAttack) {
            double degrees = angleOfAttack * 180 / Math.PI;
            int i = 0;
            while (i < angles.Length - 2 && angles[i + 1] < degrees) i++;
            return lift[i] + (lift[i + 1] - lift[i]) * (degrees - angles[i]) / (angles[i + 1] - angles[i]);
        }
    }
}
