// Tests of the MvvmValidation stand-in's rules, used the way the view models and NemzetkoziKuldemenyDokumentum use them.
using MvvmValidation;
using Xunit;

namespace Cimiratkitolto.Tests.Stubs
{
    public class MvvmValidationTests
    {
        public string Password { get; set; }
        public string PasswordConfirm { get; set; }

        /// <summary>
        /// Sets up three rules: Password is required, PasswordConfirm needs at least 3 characters,
        /// and one equality rule targets both properties. The length rule needs PasswordConfirm to
        /// be non-null whenever it runs.
        /// </summary>
        private ValidationHelper PasswordRules()
        {
            var validator = new ValidationHelper();
            validator.AddRequiredRule(() => Password, "FIELDREQUIRED");
            validator.AddRule(() => PasswordConfirm, () => RuleResult.Assert(PasswordConfirm.Length >= 3, "JELSZONAK_MINIMUM_KARAKTER"));
            validator.AddRule(() => Password, () => PasswordConfirm, () => RuleResult.Assert(Password == PasswordConfirm, "JELSZO_NEM_EGYEZIK"));
            return validator;
        }

        [Fact]
        public void Validate_runs_only_the_target_rules_and_ValidateAll_all()
        {
            Password = "abc";
            PasswordConfirm = "ab";
            var validator = PasswordRules();

            // With abc and ab, only Password's rules run. The required rule passes, the equality
            // rule fails, and the length rule on PasswordConfirm is skipped.
            var password = validator.Validate("Password");
            Assert.False(password.IsValid);
            Assert.Equal("JELSZO_NEM_EGYEZIK", (string)password.ErrorList[0]);
            Assert.Single(password.ErrorList);

            // Both the equality and length rules fail, and the shared rule is counted only once,
            // giving 2.
            Assert.Equal(2, validator.ValidateAll().ErrorList.Count);
            PasswordConfirm = "abc";
            Assert.True(validator.ValidateAll().IsValid);
            // A single space fails the required rule. Its error comes first even though the
            // equality rule fails too.
            Password = " ";
            Assert.Equal("FIELDREQUIRED", (string)validator.Validate(() => Password).ErrorList[0]);
        }

        [Fact]
        public void DataErrorInfoAdapter_reports_the_last_results_per_property()
        {
            Password = "abc";
            PasswordConfirm = "x";
            var validator = PasswordRules();
            var adapter = new DataErrorInfoAdapter(validator);
            Assert.Equal(string.Empty, adapter.Error);

            validator.ValidateAll();
            // x is both too short and different, so Password shows only the equality error while
            // PasswordConfirm shows both.
            Assert.Equal("JELSZO_NEM_EGYEZIK", adapter["Password"]);
            Assert.Contains("JELSZONAK_MINIMUM_KARAKTER", adapter["PasswordConfirm"]);
            Assert.Contains("JELSZO_NEM_EGYEZIK", adapter["PasswordConfirm"]);

            PasswordConfirm = "abc";
            // Rerunning PasswordConfirm's rules also clears Password's earlier equality error,
            // because that rule targets both properties.
            validator.Validate(() => PasswordConfirm);
            Assert.Equal(string.Empty, adapter.Error);
        }
    }
}
