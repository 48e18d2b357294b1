/*
 * View-model for the trial security-code step, binding six single-character digit fields that are
 * joined into one verification code on every change. Alongside the code it tracks failed attempts,
 * resend count, a lockout countdown, whether a code was sent and when it expires, each exposed as
 * a property that raises change notifications through the base class. IsCodeEntered and
 * IsTrialCodeExpired are computed on every read rather than stored. All user-facing text comes
 * from the wizard data's Translate with an English fallback, so the strings depend on the
 * LicenseWizardData passed to the constructor.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;
using Welvidex.License.Wizard.Services;
using Microsoft.Win32;
using System.Security.Cryptography;
using System.Xml.Serialization;

namespace resourcesGui.WelvidexLicenseWizard
{
    public partial class TrialValidationData : DataContextBase
    {
        /// <summary>
        /// Each digit field holds the text of one input box; starting empty means the joined code
        /// starts as an empty string.
        /// </summary>
        private string codeDigit1 = string.Empty;
        private string codeDigit2 = string.Empty;
        private string codeDigit3 = string.Empty;
        private string codeDigit4 = string.Empty;
        private string codeDigit5 = string.Empty;
        private string codeDigit6 = string.Empty;
        private string trialVerificationCode = string.Empty;
        private string noCode = string.Empty;
        /// <summary>
        /// Initial text for the lockout countdown display, in minutes and seconds; it matches the
        /// five-minute wait named in the too-many-attempts message.
        /// </summary>
        private string failedAttemptsCountdownTime = "05:00";
        public DispatcherTimer resendCodeTimer;
        public DispatcherTimer failedAttemtpsTimer;
        /// <summary>
        /// Default values only; this class never counts them down or applies them itself.
        /// </summary>
        private int remainingSeconds = 30;
        private int codeExpirationMinutes = 15;
        private bool isInputEnabled = true;
        private LicenseWizardData licenseWizardData;
        /// <summary>
        /// Each of the six digit setters stores the value, notifies its own binding and then
        /// rebuilds TrialVerificationCode, so the full code always reflects the most recently
        /// changed box.
        /// </summary>
        public string CodeDigit1
        {
            get => codeDigit1;
            set
            {
                codeDigit1 = value;
                FirePropertyChanged(nameof(CodeDigit1));
                UpdateFullVerificationCode();
            }
        }
        public string CodeDigit2
        {
            get => codeDigit2;
            set
            {
                codeDigit2 = value;
                FirePropertyChanged(nameof(CodeDigit2));
                UpdateFullVerificationCode();
            }
        }
        public string CodeDigit3
        {
            get => codeDigit3;
            set
            {
                codeDigit3 = value;
                FirePropertyChanged(nameof(CodeDigit3));
                UpdateFullVerificationCode();
            }
        }
        public string CodeDigit4
        {
            get => codeDigit4;
            set
            {
                codeDigit4 = value;
                FirePropertyChanged(nameof(CodeDigit4));
                UpdateFullVerificationCode();
            }
        }
        public string CodeDigit5
        {
            get => codeDigit5;
            set
            {
                codeDigit5 = value;
                FirePropertyChanged(nameof(CodeDigit5));
                UpdateFullVerificationCode();
            }
        }
        public string CodeDigit6
        {
            get => codeDigit6;
            set
            {
                codeDigit6 = value;
                FirePropertyChanged(nameof(CodeDigit6));
                UpdateFullVerificationCode();
            }
        }
        private int failedAttempts;
        private int resendCount;
        private bool canResendCode;
        private bool isFailedAttemptsCountdownActive;

        public int FailedAttempts
        {
            get => failedAttempts;
            set
            {
                failedAttempts = value;
                FirePropertyChanged(nameof(FailedAttempts));
            }
        }

        /// <summary>
        /// Reaching three resends wraps the counter back to zero and turns on the verify-email
        /// hint. For example, with ResendCount at 2, setting 3 stores 0 and sets
        /// ShowVerifyEmailMessage to true. This setter never turns the hint off again.
        /// </summary>
        public int ResendCount
        {
            get => resendCount;
            set
            {
                if (value >= 3)
                {
                    resendCount = 0;
                    ShowVerifyEmailMessage = true;
                }
                else
                {
                    resendCount = value;
                }
                FirePropertyChanged(nameof(ResendCount));
            }
        }
        public bool ShowVerifyEmailMessage
        {
            get => showVerifyEmailMessage;
            set
            {
                showVerifyEmailMessage = value;
                FirePropertyChanged(nameof(ShowVerifyEmailMessage));
            }
        }
        public bool IsInputEnabled
        {
            get => isInputEnabled;
            set
            {
                isInputEnabled = value;
                FirePropertyChanged(nameof(IsInputEnabled));
            }
        }
        public bool IsFailedAttemptsCountdownActive
        {
            get => isFailedAttemptsCountdownActive;
            set
            {
                isFailedAttemptsCountdownActive = value;
                FirePropertyChanged(nameof(IsFailedAttemptsCountdownActive));
            }
        }
        public string FailedAttemptsCountdownTime
        {
            get => failedAttemptsCountdownTime;
            set
            {
                failedAttemptsCountdownTime = value;
                FirePropertyChanged(nameof(FailedAttemptsCountdownTime));
            }
        }
        public string NoCode
        {
            get => noCode;
            set
            {
                noCode = value;
                FirePropertyChanged(nameof(NoCode));
            }
        }
        public bool CanResendCode
        {
            get => canResendCode;
            set
            {
                canResendCode = value;
                FirePropertyChanged(nameof(CanResendCode));
            }
        }
        public string TrialVerificationCode
        {
            get => trialVerificationCode;
            set
            {
                // Null becomes empty and surrounding whitespace is removed, so the length check in
                // IsCodeEntered sees only the trimmed text. IsCodeEntered is notified too because
                // it is derived from this value.
                trialVerificationCode = value?.Trim() ?? string.Empty;
                FirePropertiesChanged(nameof(TrialVerificationCode), nameof(IsCodeEntered));
            }
        }
        public int RemainingSeconds
        {
            get => remainingSeconds;
            set
            {
                remainingSeconds = value;
                FirePropertyChanged(nameof(RemainingSeconds));
            }
        }
        public int CodeExpirationMinutes
        {
            get => codeExpirationMinutes;
            set
            {
                codeExpirationMinutes = value;
                FirePropertyChanged(nameof(CodeExpirationMinutes));
            }
        }
        private bool isCodeSent;
        private bool isCodeEntered;
        private bool showVerifyEmailMessage;
        public bool IsCodeSent
        {
            get => isCodeSent;
            set
            {
                isCodeSent = value;
                FirePropertyChanged(nameof(IsCodeSent));
            }
        }
        /// <summary>
        /// Public field with no change notification, so anything that depends on it, such as
        /// IsTrialCodeExpired, has to be read again after it is set.
        /// </summary>
        public DateTime codeExpirationTime;
        private TimeSpan failedAttemptsRemainingTime;
        public TimeSpan FailedAttemptsRemainingTime
        {
            get => failedAttemptsRemainingTime;
            set
            {
                failedAttemptsRemainingTime = value;
                FirePropertyChanged(nameof(FailedAttemptsRemainingTime));
            }
        }
        /// <summary>
        /// True only when the trimmed code is exactly six characters and no lockout countdown is
        /// running. For example, "12345" gives false, and "123456" gives false while
        /// IsFailedAttemptsCountdownActive is true. The backing field is overwritten on every read
        /// and serves only as a cache of the last result.
        /// </summary>
        public bool IsCodeEntered
        {
            get
            {
                isCodeEntered = !string.IsNullOrEmpty(TrialVerificationCode) &&
                              TrialVerificationCode.Length == 6 && !IsFailedAttemptsCountdownActive;
                return isCodeEntered;
            }
        }
        /// <summary>
        /// Evaluated on each read against the local clock, and false until IsCodeSent is set,
        /// whatever codeExpirationTime holds.
        /// </summary>
        public bool IsTrialCodeExpired => isCodeSent && DateTime.Now > codeExpirationTime;
        /// <summary>
        /// Each Str property asks the wizard data for a translation and passes the English text as
        /// the fallback. When no wizard data was supplied, the null-conditional call yields null
        /// instead of the fallback.
        /// </summary>
        public string StrTooManyFailedAttempts => licenseWizardData?.Translate(TranslatableStringIds.TooManyFailedAttempts,
                                                                               "Too many failed attempts. Please wait 5 minutes before trying again.");
        public string StrTrialEvaluationFailed => licenseWizardData?.Translate(TranslatableStringIds.TrialEvaluationFailed,
                                                                               "Something went wrong, please verify your data and try again."); 
        public string StrExpiredCode => licenseWizardData?.Translate(TranslatableStringIds.ExpiredCode, "This code has expired. Please request a new one.");
        public string StrTrialCodeVerificationForm => licenseWizardData?.Translate(TranslatableStringIds.CodeVerificationForm, "Security Code Verification");
        public string StrResendTheCodeIn => licenseWizardData?.Translate(TranslatableStringIds.ResendCodeIn, "Didn't receive code? Resend the code in");
        public string StrResendTheCode => licenseWizardData?.Translate(TranslatableStringIds.ResendCode, "Didn't receive code? Resend the code");
        public string StrEnterSecurityCode => licenseWizardData?.Translate(TranslatableStringIds.EnterSecurityCode, "Enter Security Code");
        public string StrFailedAttemptsRetry => licenseWizardData?.Translate(TranslatableStringIds.FailedAttempts, "Try again in");
        public string StrResendCode => licenseWizardData?.Translate(TranslatableStringIds.JustResendCode, "Resend Code");
        public string StrEnterCode => licenseWizardData?.Translate(TranslatableStringIds.PleaseEnterCode, "Please enter the code below to activate your trial. If you don't see the email,");
        public string StrCheckSpamFolder => licenseWizardData?.Translate(TranslatableStringIds.CheckSpamFolder, "check your spam folder.");
        public string StrVerifyEmail => licenseWizardData?.Translate(TranslatableStringIds.VerifyEmail, "If you still haven't received the code, you can go back and verify your email address.");
        public string StrPaste => licenseWizardData?.Translate(TranslatableStringIds.Paste, "Paste");
        /// <summary>
        /// The wizard data is kept only for the translated strings; it may be null, and the Str
        /// properties then return null.
        /// </summary>
        public TrialValidationData(LicenseWizardData licenseWizardData)
        {
            this.licenseWizardData = licenseWizardData;
        }

        /// <summary>
        /// The null guards cover digit properties bound to null. Empty boxes collapse rather than
        /// leave gaps: digits "1", "2", "", "4", "5", "6" join to "12456", which is five
        /// characters, so IsCodeEntered stays false. Setting TrialVerificationCode already raises
        /// both notifications, and the two calls after it raise them again.
        /// </summary>
        private void UpdateFullVerificationCode()
        {
            string digit1 = CodeDigit1 ?? string.Empty;
            string digit2 = CodeDigit2 ?? string.Empty;
            string digit3 = CodeDigit3 ?? string.Empty;
            string digit4 = CodeDigit4 ?? string.Empty;
            string digit5 = CodeDigit5 ?? string.Empty;
            string digit6 = CodeDigit6 ?? string.Empty;

            TrialVerificationCode = digit1 + digit2 + digit3 + digit4 + digit5 + digit6;
            FirePropertyChanged(nameof(TrialVerificationCode));
            FirePropertyChanged(nameof(IsCodeEntered));
            
        }

        /// <summary>
        /// Each assignment already rebuilds the code and notifies its binding, so after this runs
        /// TrialVerificationCode is empty and IsCodeEntered is false. The explicit notifications
        /// and the final rebuild repeat work the setters have already done.
        /// </summary>
        public void ResetAllDigits()
        {
            CodeDigit1 = string.Empty;
            CodeDigit2 = string.Empty;
            CodeDigit3 = string.Empty;
            CodeDigit4 = string.Empty;
            CodeDigit5 = string.Empty;
            CodeDigit6 = string.Empty;

            FirePropertyChanged(nameof(CodeDigit1));
            FirePropertyChanged(nameof(CodeDigit2));
            FirePropertyChanged(nameof(CodeDigit3));
            FirePropertyChanged(nameof(CodeDigit4));
            FirePropertyChanged(nameof(CodeDigit5));
            FirePropertyChanged(nameof(CodeDigit6));
            UpdateFullVerificationCode();
        }
    }
}
