/*
 * Implements a PID controller whose output, a percentage from 0 to 100, is recomputed each time
 * GetValue is asked for PresentValue. Tuning values exist twice: configured values set through the
 * public properties, and run-time values that SetValue can override with a number or restore to
 * the configured value with NaN. The gains are recomputed whenever a band or time they depend on
 * changes. ProcessPid combines a dead-banded proportional term, an adaptively smoothed derivative
 * term and an anti-windup integral, then applies the ramp limit, and ProcessSaturationState
 * derives the saturation state from the result. All timestamps are DateTime.Now ticks times 100,
 * that is nanoseconds.
 */
using System;

namespace Braretix.Emulator.Device.Configuration.Common
{
	public class PidLoopCore
	{
		private NLog.Logger m_Log = NLog.LogManager.GetLogger("Configuration.PidLoop");
		/// <summary>
		/// Values of Action: with false the proportional term rises when Input is above Setpoint,
		/// with true ProcessPid flips the sign of the error and of the input change.
		/// </summary>
		private const bool DIRECT_ACTION = false;
		private const bool REVERSE_ACTION = true;
		/// <summary>
		/// Nanoseconds, that is 15 seconds: Feedback not rewritten within this time before the
		/// previous step is dropped to NaN.
		/// </summary>
		private const long FeedbackTimeout = 15000000000L;
		/// <summary>
		/// Integral steps smaller than this are discarded without advancing m_LastIntegralTime, so
		/// elapsed time keeps accumulating until a step is large enough.
		/// </summary>
		private const float MinimalIntegralIncrement = 0.01f;
		/// <summary>
		/// In percent output: half of it limits how far the coarse derivative may move per update,
		/// and it also sets several derivative thresholds.
		/// </summary>
		private const float MaximumDeviation = 5f;
		private const int MAximumDeviationCount = 5;
		/// <summary>
		/// Marker magnitude for m_DerivativeRefCount after a recalculation could not yet run; it
		/// stops the sign-flip reset and a second forcing.
		/// </summary>
		private const int ForceRecalcCount = 1073741823;
		private const int ChangeCountRatio = 4;
		/// <summary>
		/// Configured tuning values, written by the public setters; the m_RunTime fields below hold
		/// the values ProcessPid actually uses.
		/// </summary>
		private float m_ProportionalBand = 4f;
		private float m_IntegralTime;
		private float m_DerivativeTime = 5f;
		private float m_DeadBand;
		private float m_Bias;
		private float m_RampTime;
		private float m_SaturationTime;
		private bool m_Action;
		private bool m_SaturationLowLimitEnable;
		private bool m_SaturationHighLimitEnable;

		/// <summary>
		/// While Input or Setpoint is NaN, ProcessPid outputs NaN.
		/// </summary>
		private float m_Input = float.NaN;
		private float m_Setpoint = float.NaN;
		private float m_Output = float.NaN;
		private float m_Feedback = float.NaN;
		/// <summary>
		/// Integral term in percent output, bias included, kept within ±100.
		/// </summary>
		private float m_Integral;
		private float m_Derivative;
		/// <summary>
		/// The coarse derivative is the raw, slew-limited estimate from input changes; m_Derivative
		/// follows it at a rate set by m_DerivativeCoef, measured from the reference points.
		/// </summary>
		private float m_CoarseDerivative;
		private float m_DerivativeRefPt;
		private float m_DerivCoefRefPt;
		private float m_DerivativeCoef;
		/// <summary>
		/// Kp is 100 divided by the band, Ki is per nanosecond of error and Kd is in nanoseconds;
		/// see the Calc methods.
		/// </summary>
		private float m_ProportionalGain;
		private float m_IntegralGain;
		private float m_DerivativeGain;
		private float m_LastInput = float.NaN;

		/// <summary>
		/// Replaced in the constructor by Reset, which copies the configured band of 4.
		/// </summary>
		private float m_RunTimeProportionalBand = float.PositiveInfinity;
		private float m_RunTimeIntegralTime;
		private float m_RunTimeDerivativeTime;
		private float m_RunTimeDeadBand;
		private float m_RunTimeBias;
		private float m_RunTimeRampTime;
		private float m_RunTimeSaturationTime;
		private bool m_RunTimeAction;
		private bool m_RunTimeSaturationLowLimitEnable;
		private bool m_RunTimeSaturationHighLimitEnable;

		private bool m_Enabled = true;

		/// <summary>
		/// True while SetValue has supplied a run-time value; the public setters then change only
		/// the configured value, and a NaN SetValue or Reset clears the flag.
		/// </summary>
		private bool m_OverridenProportionalBand;
		private bool m_OverridenIntegralTime;
		private bool m_OverridenDerivativeTime;
		private bool m_OverridenDeadBand;
		private bool m_OverridenBias;
		private bool m_OverridenRampTime;
		private bool m_OverridenSaturationTime;
		private bool m_OverridenAction;
		private bool m_OverridenSaturationLowLimitEnable;
		private bool m_OverridenSaturationHighLimitEnable;

		/// <summary>
		/// Set when the run-time action changes; the next ProcessPid reloads the integral from the
		/// bias and takes a new input baseline.
		/// </summary>
		private bool m_ResetPid;

		private SaturationState m_SaturationState = SaturationState.NotSaturated;

		/// <summary>
		/// Nanosecond timestamps; zero in m_LastIntegralTime, m_LastCoarseDerivTime,
		/// m_RampStartTime, m_SaturationStartTime or m_DerivativeRefTm means not started.
		/// </summary>
		private long m_FeedbackTime;
		private long m_LastProcessTime;
		private long m_LastIntegralTime;
		private long m_LastCoarseDerivTime;
		private long m_LastDerivativeTime;
		private long m_DerivativePeriod;
		private long m_DerivativeRefTm;
		private long m_RampStartTime;
		private long m_SaturationStartTime;
		/// <summary>
		/// Interval between the last two coarse derivative updates, starting at 10 ms.
		/// </summary>
		private long m_CoarseDerivPeriod = 10000000L;
		/// <summary>
		/// Signed count of consecutive large gaps between m_Derivative and the coarse derivative;
		/// magnitude 5 triggers a coefficient recalculation.
		/// </summary>
		private int m_DerivativeRefCount;
		/// <summary>
		/// Signed count tracking how long m_Derivative keeps moving one way; magnitude 16 forces a
		/// re-evaluation.
		/// </summary>
		private int m_DerivativeRiseCount = 1;
		private bool m_CoarseRising = true;
		private bool m_IsOscillating;
		/// <summary>
		/// The last four turning points of m_Derivative, newest first, used to detect a steady
		/// oscillation.
		/// </summary>
		private float[] m_DerivOscillationPts = new float[4];		

		public virtual float Input
		{
			get { return m_Input; }
			set { m_Input = value; }
		}

		public virtual float Setpoint
		{
			get { return m_Setpoint; }
			set { m_Setpoint = value; }
		}

		public virtual float Output
		{
			get { return m_Output; }
		}

		public virtual float Feedback
		{
			get { return m_Feedback; }
			set
			{
				// The arrival time is stamped so ProcessPid can expire stale feedback; numbers are
				// clamped to 0..100 while NaN passes through and means no feedback.
				m_FeedbackTime = DateTime.Now.Ticks * 100;
				m_Feedback = (float.IsNaN(value) ? value : (value < 0f ? 0f : (value > 100f ? 100f : value)));
			}
		}

		public virtual bool Enabled
		{
			get { return m_Enabled; }
			set { m_Enabled = value; }
		}

		public virtual float ProportionalBand
		{
			get { return m_RunTimeProportionalBand; }
			set
			{
				// Values below 0.001 are rejected and the old band kept, because
				// CalcProportionalGain divides by it; all three gains depend on the band.
				if (float.IsNaN(value) || (value < 0.001f))
				{
					this.m_Log.Trace(("Improper proportional band value (" + value) + "), keeping the old one: " +
						m_ProportionalBand);
					return;
				}
				m_ProportionalBand = value;
				if (!m_OverridenProportionalBand)
				{
					m_RunTimeProportionalBand = value;
				}
				CalcProportionalGain();
				CalcIntegralGain();
				CalcDerivativeGain();
				return;
			}
		}

		public virtual float IntegralTime
		{
			get { return m_RunTimeIntegralTime; }
			set
			{
				// Negative or NaN times become zero, which gives a zero integral gain, so
				// ProcessPid just holds the integral at the bias.
				if (float.IsNaN(value) || (value < 0f))
				{
					this.m_Log.Trace(("Improper integral time value (" + value) +
						"), changed to zero.");
					value = 0f;
				}
				m_IntegralTime = value;
				if (!m_OverridenIntegralTime)
				{
					m_RunTimeIntegralTime = value;
				}
				CalcIntegralGain();
				return;
			}
		}

		public virtual float DerivativeTime
		{
			get { return m_RunTimeDerivativeTime; }
			set
			{
				// A zero derivative time gives a zero derivative gain, which makes ProcessPid hold
				// the derivative term at zero.
				if (float.IsNaN(value) || (value < 0f))
				{
					this.m_Log.Trace(("Improper derivative time value (" + value) +
						"), changed to zero.");
					value = 0f;
				}
				m_DerivativeTime = value;
				if (!m_OverridenDerivativeTime)
				{
					m_RunTimeDerivativeTime = value;
				}
				CalcDerivativeGain();
				return;
			}
		}

		public virtual float DeadBand
		{
			get { return m_RunTimeDeadBand; }
			set
			{
				if (float.IsNaN(value) || (value < 0f))
				{
					this.m_Log.Trace(("Improper dead band value (" + value) +
						"), changed to zero.");
					value = 0f;
				}
				m_DeadBand = value;
				if (!m_OverridenDeadBand)
				{
					m_RunTimeDeadBand = value;
				}
				return;
			}
		}

		public virtual float Bias
		{
			get { return m_RunTimeBias; }
			set
			{
				// Clamped into 0..100 percent; going through RunTimeBias shifts the integral by
				// the change.
				if (float.IsNaN(value) || (value < 0f))
				{
					this.m_Log.Trace(("Improper bias value (" + value) +
						"), changed to 0%.");
					value = 0f;
				}
				else if (value > 100f)
				{
					this.m_Log.Trace(("Improper bias value (" + value) +
						"), changed to 100%.");
					value = 100f;
				}
				m_Bias = value;
				if (!m_OverridenBias)
				{
					this.RunTimeBias = value;
				}
				return;
			}
		}

		public virtual float RampTime
		{
			get { return m_RunTimeRampTime; }
			set
			{
				// Ramp and saturation times are seconds limited to 0..65535; invalid values become
				// zero, and a zero ramp time disables the ramp.
				if (float.IsNaN(value) || (value < 0f) || (value > 65535f))
				{
					this.m_Log.Trace(("Improper ramp time value (" + value) +
						"), changed to zero.");
					value = 0f;
				}
				m_RampTime = value;
				if (!m_OverridenRampTime)
				{
					m_RunTimeRampTime = value;
				}
				return;
			}
		}

		public virtual float SaturationTime
		{
			get { return m_RunTimeSaturationTime; }
			set
			{
				if (float.IsNaN(value) || (value < 0f) || (value > 65535f))
				{
					this.m_Log.Trace(("Improper saturation time value (" + value) +
						"), changed to zero.");
					value = 0f;
				}
				m_SaturationTime = value;
				if (!m_OverridenSaturationTime)
				{
					m_RunTimeSaturationTime = value;
				}
				return;
			}
		}

		public virtual bool Action
		{
			get { return m_RunTimeAction; }
			set
			{
				m_Action = value;
				// Only a real change of the run-time action requests a PID reset; while
				// overridden, only the configured value changes.
				if (m_OverridenAction || (m_RunTimeAction == value))
				{
					return;
				}
				m_RunTimeAction = value;
				m_ResetPid = true;
				return;
			}
		}

		public virtual bool SaturationLowLimitEnable
		{
			get { return m_RunTimeSaturationLowLimitEnable; }
			set
			{
				m_SaturationLowLimitEnable = value;
				if (!m_OverridenSaturationLowLimitEnable)
				{
					m_RunTimeSaturationLowLimitEnable = value;
				}
				return;
			}
		}

		public virtual bool SaturationHighLimitEnable
		{
			get { return m_RunTimeSaturationHighLimitEnable; }
			set
			{
				m_SaturationHighLimitEnable = value;
				if (!m_OverridenSaturationHighLimitEnable)
				{
					m_RunTimeSaturationHighLimitEnable = value;
				}
				return;
			}
		}

		internal virtual float RunTimeBias
		{
			set
			{
				// Adds the bias change to the running integral, e.g. bias 20 to 30 with integral
				// 42 gives 52, so the output steps without losing accumulated integral.
				m_Integral += value - m_RunTimeBias;
				m_RunTimeBias = value;
				return;
			}
		}

		public virtual bool OverridenProportionalBand
		{
			get { return m_OverridenProportionalBand; }
		}

		public virtual bool OverridenIntegralTime
		{
			get { return m_OverridenIntegralTime; }
		}

		public virtual bool OverridenDerivativeTime
		{
			get { return m_OverridenDerivativeTime; }
		}

		public virtual bool OverridenDeadBand
		{
			get { return m_OverridenDeadBand; }
		}

		public virtual bool OverridenBias
		{
			get { return m_OverridenBias; }
		}

		public virtual bool OverridenRampTime
		{
			get { return m_OverridenRampTime; }
		}

		public virtual bool OverridenSaturationTime
		{
			get { return m_OverridenSaturationTime; }
		}

		public virtual bool OverridenAction
		{
			get { return m_OverridenAction; }
		}

		public virtual bool OverridenSaturationLowLimitEnable
		{
			get { return m_OverridenSaturationLowLimitEnable; }
		}

		public virtual bool OverridenSaturationHighLimitEnable
		{
			get { return m_OverridenSaturationHighLimitEnable; }
		}

		/// <summary>
		/// Reset copies the configured defaults into the run-time fields and computes the gains.
		/// </summary>
		public PidLoopCore()
		{
			Reset();
			CalcProportionalGain();
			CalcIntegralGain();
			CalcDerivativeGain();
			return;
		}

		/// <summary>
		/// Reading PresentValue is what advances the controller: it runs one ProcessPid step, and
		/// if that throws, the message is traced and the previous output returned. Flags are
		/// reported as 0 or 1, unknown properties as NaN.
		/// </summary>
		public virtual float GetValue(PropertyType propertyType)
		{
			switch (propertyType)
			{
				case PropertyType.PresentValue:
					try
					{
						ProcessPid();
					}
					catch (Exception e)
					{
						this.m_Log.Trace("Error processing the PID loop: " + e.Message);
					}
					return m_Output;
				case PropertyType.ControlledVariableValue:
					return m_Input;
				case PropertyType.SaturationState:
					return (int)m_SaturationState;
				case PropertyType.Setpoint:
					return m_Setpoint;
				case PropertyType.Feedback:
					return m_Feedback;
				case PropertyType.ProportionalBand:
					return m_RunTimeProportionalBand;
				case PropertyType.IntegralTime:
					return m_RunTimeIntegralTime;
				case PropertyType.DerivativeTime:
					return m_RunTimeDerivativeTime;
				case PropertyType.Deadband:
					return m_RunTimeDeadBand;
				case PropertyType.Bias:
					return m_RunTimeBias;
				case PropertyType.RampTime:
					return m_RunTimeRampTime;
				case PropertyType.SaturationTime:
					return m_RunTimeSaturationTime;
				case PropertyType.Action:
					if (!m_RunTimeAction)
					{
						return 0f;
					}
					return 1f;
				case PropertyType.SaturationLowLimitEnable:
					if (!m_RunTimeSaturationLowLimitEnable)
					{
						return 0f;
					}
					return 1f;
				case PropertyType.SaturationHighLimitEnable:
					if (!m_RunTimeSaturationHighLimitEnable)
					{
						return 0f;
					}
					return 1f;
				case PropertyType.Enable:
					if (!m_Enabled)
					{
						return 0f;
					}
					return 1f;
				default:
					return float.NaN;
			}
		}

		public virtual void SetValue(PropertyType propertyType, float value)
		{
			// NaN clears an override and restores the configured value, a number within the public
			// setter's range overrides it, and an out-of-range number is ignored with nothing
			// changed.
			bool bIsNaN = float.IsNaN(value);
			switch (propertyType)
			{
				case PropertyType.ControlledVariableValue:
					m_Input = value;
					break;
				case PropertyType.Setpoint:
					m_Setpoint = value;
					break;
				case PropertyType.Feedback:
					Feedback = value;
					break;
				case PropertyType.ProportionalBand:
					if (!(bIsNaN || (value >= 0.001f)))
					{
						break;
					}
					m_OverridenProportionalBand = !bIsNaN;
					m_RunTimeProportionalBand = (bIsNaN ? m_ProportionalBand : value);
					CalcProportionalGain();
					CalcIntegralGain();
					CalcDerivativeGain();
					break;
				case PropertyType.IntegralTime:
					if (!(bIsNaN || (value >= 0f)))
					{
						break;
					}
					m_OverridenIntegralTime = !bIsNaN;
					m_RunTimeIntegralTime = (bIsNaN ? m_IntegralTime : value);
					CalcIntegralGain();
					break;
				case PropertyType.DerivativeTime:
					if (!(bIsNaN || (value >= 0f)))
					{
						break;
					}
					m_OverridenDerivativeTime = !bIsNaN;
					m_RunTimeDerivativeTime = (bIsNaN ? m_DerivativeTime : value);
					CalcDerivativeGain();
					break;
				case PropertyType.Deadband:
					if (!(bIsNaN || (value >= 0f)))
					{
						break;
					}
					m_OverridenDeadBand = !bIsNaN;
					m_RunTimeDeadBand = (bIsNaN ? m_DeadBand : value);
					break;
				case PropertyType.Bias:
					if (!(bIsNaN || ((value >= 0f) && (value <= 100f))))
					{
						break;
					}
					m_OverridenBias = !bIsNaN;
					this.RunTimeBias = (bIsNaN ? m_Bias : value);
					break;
				case PropertyType.RampTime:
					if (!(bIsNaN || ((value >= 0f) && (value <= 65535f))))
					{
						break;
					}
					m_OverridenRampTime = !bIsNaN;
					m_RunTimeRampTime = (bIsNaN ? m_RampTime : value);
					break;
				case PropertyType.SaturationTime:
					if (!(bIsNaN || ((value >= 0f) && (value <= 65535f))))
					{
						break;
					}
					m_OverridenSaturationTime = !bIsNaN;
					m_RunTimeSaturationTime = (bIsNaN ? m_SaturationTime : value);
					break;
				case PropertyType.Action:
					bool bNewAction = (bIsNaN ? m_Action : (value != 0f));
					m_OverridenAction = !bIsNaN;
					if (m_RunTimeAction == bNewAction)
					{
						break;
					}
					m_RunTimeAction = bNewAction;
					m_ResetPid = true;
					break;
				case PropertyType.SaturationLowLimitEnable:
					m_OverridenSaturationLowLimitEnable = !bIsNaN;
					m_RunTimeSaturationLowLimitEnable = (bIsNaN ? m_SaturationLowLimitEnable
							: (value != 0f));
					break;
				case PropertyType.SaturationHighLimitEnable:
					m_OverridenSaturationHighLimitEnable = !bIsNaN;
					m_RunTimeSaturationHighLimitEnable = (bIsNaN ? m_SaturationHighLimitEnable
							: (value != 0f));
					break;
				case PropertyType.Enable:
					// NaN enables the loop, as does any nonzero value.
					m_Enabled = (bIsNaN || (value != 0f));
					break;
				case PropertyType.PresentValue:
				// Do nothing for those.
					break;
				case PropertyType.SaturationState:
				// Do nothing for those.
					break;
			}
		}

		/// <summary>
		/// Clears every override and restores the run-time values from the configured ones; the
		/// bias goes through RunTimeBias so the integral shifts with it, and a changed action
		/// requests a PID reset.
		/// </summary>
		public void Reset()
		{
			m_OverridenProportionalBand = false;
			m_OverridenIntegralTime = false;
			m_OverridenDerivativeTime = false;
			m_OverridenDeadBand = false;
			m_OverridenBias = false;
			m_OverridenAction = false;
			m_OverridenRampTime = false;
			m_OverridenSaturationTime = false;
			m_OverridenSaturationHighLimitEnable = false;
			m_OverridenSaturationLowLimitEnable = false;
			m_RunTimeProportionalBand = m_ProportionalBand;
			m_RunTimeIntegralTime = m_IntegralTime;
			m_RunTimeDerivativeTime = m_DerivativeTime;
			m_RunTimeDeadBand = m_DeadBand;
			m_RunTimeRampTime = m_RampTime;
			m_RunTimeSaturationTime = m_SaturationTime;
			m_RunTimeSaturationHighLimitEnable = m_SaturationHighLimitEnable;
			m_RunTimeSaturationLowLimitEnable = m_SaturationLowLimitEnable;
			this.RunTimeBias = m_Bias;
			CalcProportionalGain();
			CalcIntegralGain();
			CalcDerivativeGain();
			m_Enabled = true;
			if (m_RunTimeAction != m_Action)
			{
				m_RunTimeAction = m_Action;
				m_ResetPid = true;
			}
			return;
		}

		protected virtual void CalcProportionalGain()
		{
			// Percent output per unit of error: a band of 4 gives 25.
			m_ProportionalGain = 100f / m_RunTimeProportionalBand;
			return;
		}

		protected virtual void CalcIntegralGain()
		{
			// Band 4 and integral time 60 s give 25 / 60e9, about 4.2e-10 per nanosecond, so an
			// error of 2 held for 1 s adds about 0.83.
			m_IntegralGain = (m_RunTimeIntegralTime > 0f) ? (m_ProportionalGain / (m_RunTimeIntegralTime * 1000000000f))
				: 0f;
			return;
		}

		protected virtual void CalcDerivativeGain()
		{
			// Band 4 and derivative time 5 s give 25 * 5e9 = 1.25e11, so an input change of 0.1
			// over 1 s yields a raw derivative of 12.5 before limiting.
			m_DerivativeGain = m_ProportionalGain * m_RunTimeDerivativeTime * 1000000000f;
			return;
		}

		/// <summary>
		/// One controller step: error and input change since the last sample feed the three terms,
		/// whose sum is clamped and ramp-limited; m_LastInput, m_LastCoarseDerivTime and
		/// m_LastIntegralTime carry state between calls.
		/// </summary>
		protected virtual void ProcessPid()
		{
			long lLastProcessTime;
			float fDeltaInput;
			float fDiffFromSetpoint;
			float fDeadBand;
			float fProportional;
			long lDtSinceLastDerivUpdate;

			lLastProcessTime = DateTime.Now.Ticks * 100;
			fDeltaInput = m_Input - m_LastInput;
			fDiffFromSetpoint = m_Input - m_Setpoint;

			// A disabled loop outputs 0 and a missing input or setpoint outputs NaN; either way
			// integral, ramp, saturation and derivative baselines restart so the next valid step
			// begins from the bias.
			if (!m_Enabled || float.IsNaN(m_Input) || float.IsNaN(m_Setpoint))
			{
				float fOutput;

				if (m_Enabled)
				{
					fOutput = float.NaN;
				}
				else
				{
					fOutput = 0.0f;
				}
				ProcessSaturationState(fOutput);
				m_Output = fOutput;
				m_Integral = m_RunTimeBias;
				m_LastIntegralTime = lLastProcessTime;
				m_RampStartTime = lLastProcessTime;
				m_SaturationStartTime = 0;
				m_LastInput = float.NaN;
				m_LastCoarseDerivTime = 0;
				m_LastProcessTime = lLastProcessTime;
				return;
			}
			// After an action change, restart the integral from the bias and drop the old input
			// baseline.
			if (m_ResetPid)
			{
				m_ResetPid = false;
				fDeltaInput = float.NaN;
				m_Integral = m_RunTimeBias;
			}
			// No previous input, either on the first valid step or after a reset: take the current
			// input as baseline and restart the coarse derivative timer.
			if (float.IsNaN(fDeltaInput))
			{
				fDeltaInput = 0.0f;
				m_LastInput = m_Input;
				m_LastCoarseDerivTime = 0;
			}
			// With Action true, an input above setpoint lowers the proportional term instead of
			// raising it.
			if (m_RunTimeAction)
			{
				fDeltaInput = -fDeltaInput;
				fDiffFromSetpoint = -fDiffFromSetpoint;
			}
			// Rearranged, this drops feedback once m_LastProcessTime - m_FeedbackTime reaches 15
			// s.
			if (!(float.IsNaN(m_Feedback) || (lLastProcessTime
					- m_FeedbackTime < FeedbackTimeout + lLastProcessTime
					- m_LastProcessTime)))
			{
				m_Feedback = float.NaN;
			}
			// Half the dead band on each side: with a band of 2, an error of 0.5 becomes 0 and an
			// error of 3 becomes 2.
			fDeadBand = m_RunTimeDeadBand / 2.0f;
			if (Math.Abs(fDiffFromSetpoint) <= fDeadBand)
			{
				fDiffFromSetpoint = 0.0f;
				// While both samples sit in the band and the derivative is small, the input change
				// is zeroed too, so noise inside the band builds no derivative.
				if ((Math.Abs(m_LastInput - m_Setpoint) <= fDeadBand) && (Math.Abs(m_Derivative) <= 5.0f))
				{
					fDeltaInput = 0.0f;
					m_LastInput = m_Input;
				}
			}
			else
			{
				if (fDiffFromSetpoint < 0.0f)
				{
					fDiffFromSetpoint += fDeadBand;
				}
				else
				{
					fDiffFromSetpoint -= fDeadBand;
				}
			}
			fProportional = fDiffFromSetpoint * m_ProportionalGain;
			// Zero derivative gain or no baseline: hold the derivative at zero and start timing
			// now, which also makes the elapsed time zero so the block below is skipped.
			if ((m_DerivativeGain == 0.0f) || (m_LastCoarseDerivTime == 0))
			{
				m_Derivative = 0.0f;
				m_LastCoarseDerivTime = lLastProcessTime;
			}
			lDtSinceLastDerivUpdate = lLastProcessTime - m_LastCoarseDerivTime;
			if (lDtSinceLastDerivUpdate > 0)
			{
				// Process the coarse derivative
				var bUpdateCoarseDeriv = false;
				float fCoarseDerivative = m_CoarseDerivative;
				if (fDeltaInput != 0.0f)
				{
					// Input change times Kd over elapsed nanoseconds, then limited to a 2.5 change
					// per update and to ±100.
					fCoarseDerivative = fDeltaInput * m_DerivativeGain / lDtSinceLastDerivUpdate;
					if (Math.Abs(fCoarseDerivative - m_CoarseDerivative) > (MaximumDeviation / 2.0f))
					{
						fCoarseDerivative = m_CoarseDerivative + ((fCoarseDerivative < m_CoarseDerivative) ? -(MaximumDeviation / 2.0f) : (MaximumDeviation / 2.0f));
					}
					if (fCoarseDerivative > 100.0f)
					{
						fCoarseDerivative = 100.0f;
					}
					else if (fCoarseDerivative < -100.0f)
					{
						fCoarseDerivative = -100.0f;
					}

					// When the coarse derivative turns direction, the previous value is kept for
					// this update, so a single reversal is not followed.
					var bWasCoarseRising = m_CoarseRising;
					m_CoarseRising = fCoarseDerivative > m_CoarseDerivative;
					if ((m_CoarseDerivative != 0.0f) && (bWasCoarseRising ^ m_CoarseRising))
					{
						fCoarseDerivative = m_CoarseDerivative;
					}

					// Samples under 100 ms apart move the coarse derivative a quarter of the way;
					// slower samples replace it.
					if (lDtSinceLastDerivUpdate < 100000000L)
					{
						m_CoarseDerivative += (fCoarseDerivative - m_CoarseDerivative) / 4.0f;
					}
					else
					{
						m_CoarseDerivative = fCoarseDerivative;
					}

					m_LastCoarseDerivTime = lLastProcessTime;
					m_CoarseDerivPeriod = lDtSinceLastDerivUpdate;
					m_LastInput = m_Input;

					bUpdateCoarseDeriv = true;
				}
				else
				{
					// Without input change the coarse value is held for half the period times its
					// truncated magnitude, at least two periods. Example: period 10 ms, magnitude
					// 6 gives 30 ms; at 60 ms it is halved, past 300 ms it becomes zero.
					long lNoUpdatePeriod = m_CoarseDerivPeriod * (long)Math.Abs(fCoarseDerivative) / 2L;

					if (lNoUpdatePeriod < (m_CoarseDerivPeriod * 2L))
					{
						lNoUpdatePeriod = m_CoarseDerivPeriod * 2L;
					}
					if (lDtSinceLastDerivUpdate > lNoUpdatePeriod)
					{
						if (lDtSinceLastDerivUpdate <= (lNoUpdatePeriod * 10L))
						{
							fCoarseDerivative = fCoarseDerivative * lNoUpdatePeriod / lDtSinceLastDerivUpdate;
						}
						else
						{
							fCoarseDerivative = 0.0f;
						}

						bUpdateCoarseDeriv = true;
					}
				}

				if (bUpdateCoarseDeriv)
				{
					// A gap of opposite sign to the current count resets it, a gap of 10 or more
					// jumps it to ±5, and a gap of 5 or more steps it by one.
					float fDerivativeChange = m_Derivative - fCoarseDerivative;

					if ((m_DerivativeRefCount != 0) && (Math.Abs(m_DerivativeRefCount) < ForceRecalcCount)
						&& ((fDerivativeChange < 0.0f) ^ (m_DerivativeRefCount < 0)))
					{
						m_DerivativeRefCount = 0;
					}
					else if (Math.Abs(fDerivativeChange) >= (MaximumDeviation * 2.0f))
					{
						m_DerivativeRefCount = (fDerivativeChange < 0.0f) ? -MAximumDeviationCount : MAximumDeviationCount;
					}
					else if (Math.Abs(fDerivativeChange) >= MaximumDeviation)
					{
						m_DerivativeRefCount += (fDerivativeChange < 0.0f) ? -1 : 1;
					}
				}

				// There's a risk of oscillation if it goes from decreasing to increasing, or 
				// increasing to decreasing.
				// We stabilize the derivative when this situation is detected (use the average of the
				// min and max values over a full cycle).
				bool bRiseCountTooHigh = Math.Abs(m_DerivativeRefCount) >= MAximumDeviationCount;
				// This situation occurs when the real coarse derivative constantly rises for 
				// longer than a few half cycles: the derivative is changing too slowly.
				bool bRiseCountForceReeval = Math.Abs(m_DerivativeRiseCount) >= 16;
				// Compute a new target derivative if:
				// - there's no coefficient yet.
				// - there are enough consecutive changes in the coarse derivative away from the computed
				//   derivative.
				// - the derivative has been rising for a long time.
				bool bRecalcDerivative = (m_DerivativeCoef == 0.0f) || bRiseCountTooHigh
					|| bRiseCountForceReeval;
				bool bUpdateFromCoarseDeriv = !bRecalcDerivative;

				// Estimate a new coefficient from how far the derivative moved away from
				// m_DerivCoefRefPt, but only once enough time has passed.
				if (bRecalcDerivative)
				{
					float fNewDerivCoefRefPt;

					if (bRiseCountForceReeval)
					{
						fNewDerivCoefRefPt = m_Derivative;
					}
					else
					{
						fNewDerivCoefRefPt = fCoarseDerivative;
					}
					if (m_DerivativeRefTm == 0)
					{
						m_DerivativeRefTm = lLastProcessTime;
						m_DerivCoefRefPt = fCoarseDerivative;
					}
					lDtSinceLastDerivUpdate = lLastProcessTime - m_DerivativeRefTm;

					if (m_DerivativePeriod == 0)
					{
						// First estimate of the derivative update period: 40% of the coarse
						// period.
						m_DerivativePeriod = m_CoarseDerivPeriod * 4L / 10L;
					}

					// Distance between the new reference value and the one stored when timing
					// began.
					float fDerivativeDiff = Math.Abs(fNewDerivCoefRefPt - m_DerivCoefRefPt);

					// Don't recalc the derivative if we haven't waited for long (at least 10
					// derivative periods with enough change, or 100 derivative periods once a
					// coefficient exists).
					if (((lDtSinceLastDerivUpdate > (m_DerivativePeriod * 10L))
							&& (fDerivativeDiff > (MaximumDeviation / 2.0f))) || ((lDtSinceLastDerivUpdate > (m_DerivativePeriod * 100L))
								&& (m_DerivativeCoef != 0.0f)))
					{
						float fNewDerivativeCoef;

						if (fDerivativeDiff > (MaximumDeviation / 2.0f))
						{
							// The change per nanosecond is scaled by the headroom left below 100,
							// then turned into a per-period coefficient through the exponential
							// below; the period is at least a tenth of the coarse period or the
							// last step interval.
							fNewDerivativeCoef = (fDerivativeDiff * 10.0f) / (lDtSinceLastDerivUpdate * (100.0f - Math.Abs(fNewDerivCoefRefPt)));
							m_DerivativePeriod = Math.Max(m_CoarseDerivPeriod / 10, lLastProcessTime - m_LastProcessTime);
							// Let: y1 = DerivativeCoef, t1 = DerivativePeriod
							//      y2 = fNewDerivativeCoef, t2 = period between DerivCoefRefPt and
							//                                    fNewDerivCoefRefPt
							// We want to find the exponential function that passes through both points:
							//   y = exp(a*t) - 1
							//   y1 = exp(a*t1) - 1 <-> exp(a*t1) = y1 + 1 <-> a = ln(y1+1)/t1
							//   y2 = exp(a*t2) - 1 <-> exp(a*t2) = y2 + 1
							//                      <-> ln(y+1) = t2 * ln(y1+1)/t1 <-> ln(y2+1) = t2*a
							// From that we find
							//   y2 = exp(ln(y2+1)) - 1 = exp(t2*a) - 1
							fNewDerivativeCoef = (float)(Math.Exp(fNewDerivativeCoef * m_DerivativePeriod) - 1.0d);
						}
						else
						{
							fNewDerivativeCoef = m_DerivativeCoef;
						}
						if (m_DerivativeCoef != 0.0f)
						{
							// A forced re-evaluation clamps the new coefficient between coef / 4.5
							// and coef / 1.5; repeated large gaps clamp it between 1.5 and 4.5
							// times coef.
							if (bRiseCountForceReeval)
							{
								fNewDerivativeCoef = Math.Min(m_DerivativeCoef / 1.5f, Math.Max(m_DerivativeCoef / 4.5f, fNewDerivativeCoef));
							}
							else if (bRiseCountTooHigh)
							{
								fNewDerivativeCoef = Math.Max(m_DerivativeCoef * 1.5f, Math.Min(m_DerivativeCoef * 4.5f, fNewDerivativeCoef));
							}
						}
						// Restart tracking from here: gap count and turning points cleared, rise
						// count set to 8 signed toward the coarse derivative, and m_Derivative
						// snapped to it unless forced.
						m_DerivativeCoef = fNewDerivativeCoef;
						m_DerivativeRefTm = lLastProcessTime;
						m_LastDerivativeTime = lLastProcessTime;
						m_DerivativeRefCount = 0;
						m_DerivativeRiseCount = 8;
						for (int i = 0; i < m_DerivOscillationPts.Length; i++)
						{
							m_DerivOscillationPts[i] = 0.0f;
						}
						m_IsOscillating = false;
						if (fCoarseDerivative < m_Derivative)
						{
							m_DerivativeRiseCount = -m_DerivativeRiseCount;
						}
						if (!bRiseCountForceReeval)
						{
							m_Derivative = fCoarseDerivative;
						}
						m_DerivativeRefPt = m_Derivative;
						m_DerivCoefRefPt = m_Derivative;
					}
					else
					{
						// Not ready to recalculate: while the derivative is near zero, restart the
						// reference point and time from its current value.
						if ((Math.Abs(m_Derivative) < (MaximumDeviation / 2.0f)) && (m_DerivativeCoef != 0.0f))
						{
							m_DerivCoefRefPt = m_Derivative;
							m_DerivativeRefTm = lLastProcessTime;
						}
						// Large gaps persist without a new coefficient: mark the count as forced
						// and snap m_Derivative to the coarse value.
						if (bRiseCountTooHigh && (Math.Abs(m_DerivativeRefCount) < ForceRecalcCount))
						{
							m_DerivativeRefCount = (m_DerivativeRefCount < 0) ? -ForceRecalcCount : ForceRecalcCount;
							m_Derivative = fCoarseDerivative;
						}
						if (bRiseCountForceReeval)
						{
							bUpdateCoarseDeriv = false;
						}
						bUpdateFromCoarseDeriv = true;
					}
				}
				if (bUpdateFromCoarseDeriv)
				{
					int nDerivChange;

					if (fCoarseDerivative == m_Derivative)
					{
						nDerivChange = 0;
					}
					else if (fCoarseDerivative < m_Derivative)
					{
						nDerivChange = -1;
					}
					else
					{
						nDerivChange = 1;
					}
					if (nDerivChange == 0)
					{
						m_DerivativeRefPt = m_Derivative;
					}
					else if ((m_DerivativeRiseCount < 0) ^ (nDerivChange < 0))
					{
						// Movement against the rise count's sign is a turning point: if the last
						// two swings differ by at most a factor of 2 and the smaller exceeds 0.25,
						// the derivative is flagged as oscillating.
						float fRiseDistFromRefPt = Math.Abs(m_Derivative - m_DerivativeRefPt);
						var fRiseSearchRatio = Math.Abs((m_DerivOscillationPts[0] - m_DerivOscillationPts[1])
								/ (m_DerivOscillationPts[2] - m_DerivOscillationPts[3]));

						if (fRiseSearchRatio < 1.0f)
						{
							fRiseSearchRatio = 1.0f / fRiseSearchRatio;
						}
						if (fRiseSearchRatio <= 2.0f)
						{
							var fSeenDelta = Math.Min(Math.Abs(m_DerivOscillationPts[0] - m_DerivOscillationPts[1]),
									Math.Abs(m_DerivOscillationPts[2] - m_DerivOscillationPts[3]));
							m_IsOscillating = fSeenDelta > 0.25f;
						}
						m_DerivOscillationPts[3] = m_DerivOscillationPts[2];
						m_DerivOscillationPts[2] = m_DerivOscillationPts[1];
						m_DerivOscillationPts[1] = m_DerivOscillationPts[0];
						m_DerivOscillationPts[0] = m_Derivative;
						// A small swing that is not an oscillation only flips the count's sign.
						if ((fRiseDistFromRefPt < 0.25f) && (!m_IsOscillating))
						{
							m_DerivativeRiseCount = -m_DerivativeRiseCount;
						}
						else
						{
							// Otherwise flip and grow the count using C# integer division: 8 with
							// a downward turn becomes (-6 - 8) / 4 * 4 - 1 = -13.
							m_DerivativeRiseCount = (6 * nDerivChange - m_DerivativeRiseCount) / 4 * 4
								+ nDerivChange;
						}
						m_DerivativeRefPt = m_Derivative;
					}
					else
					{
						// Same direction: extend the current turning point and, outside
						// oscillation, let the count decay toward ±1 on each coarse update.
						if (nDerivChange < 0)
						{
							m_DerivOscillationPts[0] = Math.Min(m_DerivOscillationPts[0], m_Derivative);
						}
						else
						{
							m_DerivOscillationPts[0] = Math.Max(m_DerivOscillationPts[0], m_Derivative);
						}
						if (bUpdateCoarseDeriv && (!m_IsOscillating) && (Math.Abs(m_DerivativeRiseCount) > 1))
						{
							m_DerivativeRiseCount -= nDerivChange;
						}
						// Once per derivative period, m_Derivative moves by the coefficient times
						// its offset from the reference point, but not past the coarse derivative
						// in the current direction.
						if (lLastProcessTime - m_LastDerivativeTime >= m_DerivativePeriod)
						{
							var fDerivativeTarget = m_Derivative
								+ m_DerivativeCoef * (m_Derivative + fCoarseDerivative - 2.0f * m_DerivativeRefPt);

							if (m_DerivativeRiseCount < 0)
							{
								m_Derivative = Math.Max(fCoarseDerivative, fDerivativeTarget);
							}
							else
							{
								m_Derivative = Math.Min(fCoarseDerivative, fDerivativeTarget);
							}
							m_LastDerivativeTime = lLastProcessTime;
						}
					}
				}
				// Without a recalculation, the coefficient reference follows the latest reference
				// point and time.
				if (!bRecalcDerivative)
				{
					m_DerivCoefRefPt = m_DerivativeRefPt;
					m_DerivativeRefTm = lLastProcessTime;
				}
			}
			// With no integral gain, or before the first timed step, the integral is simply the
			// bias.
			if ((m_IntegralGain == 0.0f) || (m_LastIntegralTime == 0))
			{
				m_Integral = m_RunTimeBias;
				m_LastIntegralTime = lLastProcessTime;
			}
			else if (!(float.IsNaN(m_Feedback) || (Math.Abs(m_Output - m_Feedback) < 0.99f)))
			{
				m_Integral = m_Feedback - fProportional - m_Derivative + (float)((fDiffFromSetpoint
							< 0.0f) ? -1 : 1);
				m_LastIntegralTime = lLastProcessTime;
			}
			else
			{
				long lDiffTime;
				float fIntegralIncrement;

				lDiffTime = lLastProcessTime - m_LastIntegralTime;
				fIntegralIncrement = fDiffFromSetpoint * (float)lDiffTime * m_IntegralGain;
				// The integral clock advances only when the step is kept; a small step is dropped
				// and its time carried over unless RunTimeIntegralTime * 1e6 ns have passed.
				if ((Math.Abs(fIntegralIncrement) >= MinimalIntegralIncrement)
					|| (lDiffTime >= (long)(m_RunTimeIntegralTime * 1000000.0f)))
				{
					m_LastIntegralTime = lLastProcessTime;
				}
				else
				{
					fIntegralIncrement = 0.0f;
				}
				var fWindupSum = fProportional + m_Derivative + m_Integral;
				if ((fIntegralIncrement > 0.0f) && (fWindupSum < 105.0f))
				{
					m_Integral += fIntegralIncrement;
				}
				else if ((fIntegralIncrement < 0.0f) && (fWindupSum > -105.0f) && (m_Integral > 0.0f))
				{
					// Negative steps need a sum above -105 and a positive integral, and may not
					// take the integral below 0 or the sum below -105.
					if ((m_Integral + fIntegralIncrement) < 0.0f)
					{
						fIntegralIncrement = -m_Integral;
					}
					if ((fWindupSum + fIntegralIncrement) < -105.0f)
					{
						fIntegralIncrement = -105.0f - fWindupSum;
					}
					// Once the sum would be at or below -5, the integral may not drop under the
					// bias. Example: sum -3, integral 20, bias 30, step -4 becomes min(10, -2) =
					// -2, ending at sum -5.
					if (((fWindupSum + fIntegralIncrement) <= -5.0f) && ((m_Integral + fIntegralIncrement) < m_RunTimeBias))
					{
						fIntegralIncrement = Math.Min(m_RunTimeBias - m_Integral, -5.0f - fWindupSum);
						if (fIntegralIncrement > 0.0f)
						{
							fIntegralIncrement = 0.0f;
						}
					}
					m_Integral += fIntegralIncrement;
				}
				// The integral stays within ±100 whatever the step.
				if (m_Integral < -100.0f)
				{
					m_Integral = -100.0f;
				}
				else if (m_Integral > 100.0f)
				{
					m_Integral = 100.0f;
				}
			}
			// Sum of the three terms, clamped to the 0..100 output range.
			var fOutput2 = fProportional + m_Derivative + m_Integral;
			if (fOutput2 < 0.0f)
			{
				fOutput2 = 0.0f;
			}
			else if (fOutput2 > 100.0f)
			{
				fOutput2 = 100.0f;
			}
			// The ramp cap rises from 0 to 100 over RampTime seconds after a restart; with 10 s,
			// after 2 s the cap is 2e9 / 1e8 = 20. At 100 the ramp ends.
			if ((m_RunTimeRampTime > 0.0f) && (m_RampStartTime != 0))
			{
				float fRampLimit;

				fRampLimit = (lLastProcessTime - m_RampStartTime)
					/ (m_RunTimeRampTime * 10000000.0f);
				if (fRampLimit < 100.0f)
				{
					fOutput2 = Math.Min(fOutput2, fRampLimit);
				}
				else
				{
					m_RampStartTime = 0;
				}
			}
			// Saturation is judged against the previous m_Output, so it must run before m_Output
			// is replaced.
			ProcessSaturationState(fOutput2);
			m_Output = fOutput2;
			m_LastProcessTime = lLastProcessTime;
			return;
		}

		/// <summary>
		/// Output at 0 or 100 starts a timer, restarted when it differs from the previous output;
		/// after RunTimeSaturationTime seconds the matching state is reported if that limit is
		/// enabled, otherwise NotSaturated.
		/// </summary>
		protected void ProcessSaturationState(float output)
		{
			long lCurtime;
			SaturationState saturationState;

			lCurtime = DateTime.Now.Ticks * 100;
			saturationState = SaturationState.NotSaturated;
			if ((output <= 0.0f) || (output >= 100.0f))
			{
				if ((m_SaturationStartTime == 0) || (m_Output != output))
				{
					m_SaturationStartTime = lCurtime;
				}
				if ((lCurtime - m_SaturationStartTime) >= (m_RunTimeSaturationTime * 1000000000.0f))
				{
					if (output <= 0.0f)
					{
						if (m_RunTimeSaturationLowLimitEnable)
						{
							saturationState = SaturationState.SaturatedLow;
						}
					}
					else
					{
						if (m_RunTimeSaturationHighLimitEnable)
						{
							saturationState = SaturationState.SaturatedHigh;
						}
					}
				}
			}
			else
			{
				m_SaturationStartTime = 0;
			}
			m_SaturationState = saturationState;
			return;
		}
	}
}
