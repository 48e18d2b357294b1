/*
 * Removes the RetryDelayMinutes column from the Schedules table and records the model of
 * ProductStorageDbContext as it stands after that change. Up drops the column and Down puts it
 * back as a non-null integer. BuildTargetModel describes every entity, column, key and index once
 * Up has run. EF Core orders migrations by their Migration IDs and compares the next model change
 * against this target model, which is why the Schedule entity below has no RetryDelayMinutes
 * property.
 */
using System;
using Welvidex.Updater.Service.Data;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Migrations;

#nullable disable

namespace Welvidex.Updater.Service.Migrations;

/// <summary>
/// The DbContext attribute binds this migration to ProductStorageDbContext only. The Migration ID
/// is what EF Core writes to its history table once Up succeeds, and it is also what decides the
/// order in which migrations are applied.
/// </summary>
[DbContext(typeof(ProductStorageDbContext))]
[Migration("20260522162107_RemoveRetryDelayMinutesColumn")]
public class RemoveRetryDelayMinutesColumn : Migration
{
    /// <inheritdoc />
    protected override void Up(MigrationBuilder migrationBuilder)
    {
        // Dropping the column discards its stored value on every schedule row. This migration
        // copies none of those values elsewhere.
        migrationBuilder.DropColumn(
            name: "RetryDelayMinutes",
            table: "Schedules");
    }

    /// <inheritdoc />
    protected override void Down(MigrationBuilder migrationBuilder)
    {
        // Because Up already threw the values away, rolling back cannot restore them. A schedule
        // that had RetryDelayMinutes 15 before Up comes back with 0, since existing rows get the
        // default value to satisfy nullable false.
        migrationBuilder.AddColumn<int>(
            name: "RetryDelayMinutes",
            table: "Schedules",
            type: "INTEGER",
            nullable: false,
            defaultValue: 0);
    }

    /// <inheritdoc />
    protected override void BuildTargetModel(ModelBuilder modelBuilder)
    {
#pragma warning disable 612, 618
        // This annotation records which EF Core product version this target model was built
        // against.
        modelBuilder.HasAnnotation("ProductVersion", "9.0.0");

        // Entities are named by string rather than by CLR type. That keeps this model fixed even
        // if the entity classes change in later code.
        modelBuilder.Entity("Welvidex.Updater.Service.Data.Entities.DownloadRecord", b =>
        {
            // ValueGeneratedOnAdd lets the database assign the key on insert, so new rows are
            // saved with Id left at 0.
            b.Property<int>("Id")
                .ValueGeneratedOnAdd()
                .HasColumnType("INTEGER")
                .HasColumnName("Id");

            // DateTimeOffset values are stored as TEXT columns throughout this model.
            b.Property<DateTimeOffset>("CompletedAt")
                .HasColumnType("TEXT")
                .HasColumnName("CompletedAt");

            // With nullable annotations disabled, a string column allows null unless IsRequired is
            // set. IsRequired here makes it NOT NULL.
            b.Property<string>("DownloadFolderHint")
                .IsRequired()
                .HasColumnType("TEXT")
                .HasColumnName("DownloadFolderHint");

            b.Property<string>("LocalFilePath")
                .IsRequired()
                .HasMaxLength(2000)
                .HasColumnType("TEXT")
                .HasColumnName("LocalFilePath");

            // ErrorMessage has no IsRequired, so it is the one nullable string column in
            // Downloads.
            b.Property<string>("ErrorMessage")
                .HasMaxLength(1000)
                .HasColumnType("TEXT")
                .HasColumnName("ErrorMessage");

            b.Property<string>("Checksum")
                .IsRequired()
                .HasMaxLength(100)
                .HasColumnType("TEXT")
                .HasColumnName("Checksum");

            b.Property<string>("LogicalName")
                .IsRequired()
                .HasMaxLength(1000)
                .HasColumnType("TEXT")
                .HasColumnName("LogicalName");

            b.Property<long>("ReportedSize")
                .HasColumnType("INTEGER")
                .HasColumnName("ReportedSize");

            b.Property<string>("Status")
                .IsRequired()
                .HasMaxLength(255)
                .HasColumnType("TEXT")
                .HasColumnName("Status");

            // TransferredAt is nullable, so rows can exist before a transfer time is known.
            // CompletedAt is non-nullable and must always hold a value.
            b.Property<DateTimeOffset?>("TransferredAt")
                .HasColumnType("TEXT")
                .HasColumnName("TransferredAt");

            b.Property<int>("UsedCount")
                .HasColumnType("INTEGER")
                .HasColumnName("UsedCount");

            b.Property<string>("Variant")
                .IsRequired()
                .HasColumnType("TEXT")
                .HasColumnName("Variant");

            b.Property<DateTimeOffset>("VersionAvailableAt")
                .HasColumnType("TEXT")
                .HasColumnName("VersionAvailableAt");

            b.HasKey("Id");

            // The unique index allows at most one row for each pair of Status and
            // DownloadFolderHint. A second row with the same Status and the same hint fails on
            // insert.
            b.HasIndex(new[] { "Status", "DownloadFolderHint" })
                .IsUnique()
                .HasDatabaseName("IX_Downloads_Status_DownloadFolderHint");

            // Passing null as the schema maps the table to the default schema.
            b.ToTable("Downloads", (string)null);
        });

        // This Schedule definition reflects the state after Up, with RetryDelayMinutes gone. Down
        // changes the database but not this model.
        modelBuilder.Entity("Welvidex.Updater.Service.Data.Entities.Schedule", b =>
        {
            b.Property<int>("Id")
                .ValueGeneratedOnAdd()
                .HasColumnType("INTEGER")
                .HasColumnName("Id");

            b.Property<string>("DaysOfWeek")
                .IsRequired()
                .HasMaxLength(64)
                .HasColumnType("TEXT")
                .HasColumnName("DaysOfWeek");

            b.Property<string>("DownloadFolder")
                .IsRequired()
                .HasMaxLength(1000)
                .HasColumnType("TEXT")
                .HasColumnName("DownloadFolder");

            b.Property<string>("Frequency")
                .IsRequired()
                .HasMaxLength(255)
                .HasColumnType("TEXT")
                .HasColumnName("Frequency");

            // The bool IsEnabled is stored in an INTEGER column.
            b.Property<bool>("IsEnabled")
                .HasColumnType("INTEGER")
                .HasColumnName("IsEnabled");

            b.Property<DateTimeOffset?>("LastRunAt")
                .HasColumnType("TEXT")
                .HasColumnName("LastRunAt");

            // LastRunAt and NextRunAt are nullable, so a schedule row can exist without either
            // time set.
            b.Property<DateTimeOffset?>("NextRunAt")
                .HasColumnType("TEXT")
                .HasColumnName("NextRunAt");

            b.Property<string>("ProductName")
                .IsRequired()
                .HasMaxLength(255)
                .HasColumnType("TEXT")
                .HasColumnName("ProductName");

            b.Property<DateTimeOffset>("UpdatedAt")
                .HasColumnType("TEXT")
                .HasColumnName("UpdatedAt");

            b.Property<int>("IntervalMinutes")
                .HasColumnType("INTEGER")
                .HasColumnName("IntervalMinutes");

            b.Property<string>("Variant")
                .IsRequired()
                .HasColumnType("TEXT")
                .HasColumnName("Variant");

            b.HasKey("Id");

            // The unique index on ProductName and Variant allows at most one schedule per product
            // and variant. Adding a second schedule for the same pair fails.
            b.HasIndex(new[] { "ProductName", "Variant" })
                .IsUnique()
                .HasDatabaseName("IX_Schedules_ProductName_Variant");

            b.ToTable("Schedules", (string)null);
        });

        modelBuilder.Entity("Welvidex.Updater.Service.Data.Entities.ProductInstallation", b =>
        {
            b.Property<int>("Id")
                .ValueGeneratedOnAdd()
                .HasColumnType("INTEGER")
                .HasColumnName("Id");

            b.Property<DateTimeOffset>("InstalledAt")
                .HasColumnType("TEXT")
                .HasColumnName("InstalledAt");

            b.Property<string>("Label")
                .IsRequired()
                .HasColumnType("TEXT")
                .HasColumnName("Label");

            b.Property<DateTimeOffset?>("LastVerifiedAt")
                .HasColumnType("TEXT")
                .HasColumnName("LastVerifiedAt");

            b.Property<string>("Url")
                .IsRequired()
                .HasMaxLength(255)
                .HasColumnType("TEXT")
                .HasColumnName("Url");

            b.Property<int>("Priority")
                .HasColumnType("INTEGER")
                .HasColumnName("Priority");

            b.Property<string>("VersionPrefix")
                .IsRequired()
                .HasColumnType("TEXT")
                .HasColumnName("VersionPrefix");

            b.HasKey("Id");

            // Both ProductInstallations indexes are non-unique, so duplicate Url, Label and
            // VersionPrefix combinations are allowed.
            b.HasIndex("Url")
                .HasDatabaseName("IX_ProductInstallations_Url");

            b.HasIndex(new[] { "Url", "Label", "VersionPrefix" })
                .HasDatabaseName("IX_ProductInstallations_Url_Label_VersionPrefix");

            b.ToTable("ProductInstallations", (string)null);
        });

        modelBuilder.Entity("Welvidex.Updater.Service.Data.Entities.DownloadStep", b =>
        {
            b.Property<int>("Id")
                .ValueGeneratedOnAdd()
                .HasColumnType("INTEGER")
                .HasColumnName("Id");

            b.Property<int>("AttemptCount")
                .HasColumnType("INTEGER")
                .HasColumnName("AttemptCount");

            // In this model DownloadRecordId is a plain required integer column.
            b.Property<int>("DownloadRecordId")
                .HasColumnType("INTEGER")
                .HasColumnName("DownloadRecordId");

            b.Property<int>("ErrorCount")
                .HasColumnType("INTEGER")
                .HasColumnName("ErrorCount");

            b.Property<int>("FileCount")
                .HasColumnType("INTEGER")
                .HasColumnName("FileCount");

            // PartialFileSize is the only nullable numeric column in DownloadSteps. Every other
            // count stays non-null and reads 0 when not set.
            b.Property<long?>("PartialFileSize")
                .HasColumnType("INTEGER")
                .HasColumnName("PartialFileSize");

            b.Property<int>("ProgressPercent")
                .HasColumnType("INTEGER")
                .HasColumnName("ProgressPercent");

            b.Property<int>("RetryCount")
                .HasColumnType("INTEGER")
                .HasColumnName("RetryCount");

            b.Property<int>("SequenceNumber")
                .HasColumnType("INTEGER")
                .HasColumnName("SequenceNumber");

            b.Property<int>("StatusCode")
                .HasColumnType("INTEGER")
                .HasColumnName("StatusCode");

            // DownloadSteps has only its primary key and no further indexes in this model.
            b.HasKey("Id");

            b.ToTable("DownloadSteps", (string)null);
        });
#pragma warning restore 612, 618
    }
}
